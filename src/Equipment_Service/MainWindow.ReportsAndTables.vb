' Event handlers on the main window that open reports and table-editing windows. Each report
' handler creates a report object, gives it the connection string from Settings1.SQLDataPath,
' fills in date and equipment-number parameters or a query string, calls CreateDocument and shows
' the report in a new ReportViewer. The group-based reports first fill a DropDownListW with fixed
' choices and then the names of active groups from the Groups table, and pick a query by the
' selected index, so the fixed choices must stay in their current order. The table handlers refuse
' access levels 0, 1 and 2, then open a Data window configured with a title, table name and select
' command. Every report handler catches any exception and shows its full text in a message box;
' the table handlers do not.
Imports System.Data.SqlClient
Imports System.Windows
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core

Namespace Equipment_Service
Partial Public Class MainWindow
    Inherits ThemedWindow

#Region "Events"
    ''' <summary>
    ''' Both checkboxes are wired to this one handler, and each click re-evaluates both of them
    ''' whichever was clicked. A checked box copies the current reading into its last-service box;
    ''' an unchecked box restores the value held in LastServiceHold or LastTransServiceHold. For
    ''' example, with current miles 12000, checking the box sets last service to 12000, and
    ''' unchecking it puts the held value back. IsChecked is nullable, so an indeterminate state
    ''' falls to the Else branch.
    ''' </summary>
    Private Sub cbASLastService_Checked(sender As Object, e As RoutedEventArgs) Handles cbASLastService.Click, cbASLastTransService.Click
        Try
            If cbASLastService.IsChecked = True Then
                tbASLast_Service_Miles.Text = tbASCurrentMiles.Text
                cbASLastService.Content = "Serviced"
            Else
                tbASLast_Service_Miles.Text = LastServiceHold
                cbASLastService.Content = "Not Serviced"
            End If
            ' This is tested separately from the first checkbox, so the two service types can be
            ' marked independently in the same click.
            If cbASLastTransService.IsChecked = True Then
                tbASLast_Trans_Service_Miles.Text = tbASCurrentMiles.Text
                cbASLastTransService.Content = "Serviced"
            Else
                tbASLast_Trans_Service_Miles.Text = LastTransServiceHold
                cbASLastTransService.Content = "Not Serviced"
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Opens the fuel log report for today only, spanning every equipment number from the lowest to
    ''' the highest in EquipmentList.
    ''' </summary>
    Private Sub biFuelLogReport_ItemClick(sender As Object, e As ItemClickEventArgs)
        Try
            Dim FuelLogReport As New FuelLogReport
            FuelLogReport.Connection1 = Settings1.SQLDataPath
            ' Start and end are both today, so the report covers a single day until the user
            ' changes the parameters in the viewer.
            FuelLogReport.P1_StartDate.Value = Now.Date
            FuelLogReport.P1_EndDate.Value = Now.Date
            ' Open connection.'
            Using connection As New SqlConnection(Settings1.SQLDataPath)
                ' Create new SqlCommand object.'
                Using cmd As New SqlCommand("Select MAX(EquipmentNumber),MIN(EquipmentNumber) from EquipmentList")
                    ' Create new SqlDataAdapter'
                    Using da As New SqlDataAdapter()
                        ' Use base class.'
                        cmd.Connection = connection
                        da.SelectCommand = cmd
                        Using dt As New DataTable()
                            ' Fill opens the closed connection itself and closes it again
                            ' afterwards, which is why no explicit Open call appears.
                            da.Fill(dt)

                            ' An aggregate query with no GROUP BY returns exactly one row. Column
                            ' 1 is MIN and column 0 is MAX, matching the select order. With
                            ' numbers 101 to 250 the range becomes 101 to 250. On an empty table
                            ' both values are NULL, CInt throws on DBNull, and the exception is
                            ' shown by the Catch below.
                            For Each dsr As DataRow In dt.Rows
                                FuelLogReport.P_EQNumber.Value = CInt(dsr(1))
                                FuelLogReport.P_EQNumberEnd.Value = CInt(dsr(0))
                            Next
                        End Using
                    End Using
                End Using
            End Using
            Dim ReportWindow As New ReportViewer
            ReportWindow.documentPreview1.DocumentSource = FuelLogReport
            FuelLogReport.CreateDocument()
            ReportWindow.Show()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Service report with a choice of filter. Indices 0 to 4 are fixed status or percentage
    ''' filters, and any later index is a group name.
    ''' </summary>
    Private Sub biServiceReport_ItemClick(sender As Object, e As ItemClickEventArgs)
        Try
            Dim DropDownListW As New DropDownListW
            ThemeManager.SetThemeName(DropDownListW, My.Settings.Theme)

            ' The If chain below tests these positions by index, so inserting or reordering a
            ' fixed entry shifts every branch. Group names start at index 5.
            DropDownListW.cbGroupsList.Items.Clear()
            DropDownListW.cbGroupsList.Items.Add("All Groups")
            DropDownListW.cbGroupsList.Items.Add("All Groups Past Due")
            DropDownListW.cbGroupsList.Items.Add("Greater Than 90 Percent")
            DropDownListW.cbGroupsList.Items.Add("Greater Than 80 Percent")
            DropDownListW.cbGroupsList.Items.Add("Greater Than 70 Percent")
            Using connection As New SqlConnection(Settings1.SQLDataPath)
                ' Create new SqlCommand object.'
                Using cmd As New SqlCommand("Select Name from Groups where Status=1 order by Name")
                    ' Create new SqlDataAdapter'
                    Using da As New SqlDataAdapter()
                        ' Use base class.'
                        cmd.Connection = connection
                        da.SelectCommand = cmd
                        Using dt As New DataTable()
                            da.Fill(dt)
                            For Each dsr As DataRow In dt.Rows
                                ' CStr throws if a Name is NULL, which aborts the whole report
                                ' through the Catch.
                                DropDownListW.cbGroupsList.Items.Add(CStr(dsr("Name")))
                            Next
                        End Using
                    End Using
                End Using
            End Using

            DropDownListW.cbGroupsList.SelectedIndex = 0

            ' ShowDialog returns a nullable Boolean. Only an explicit True builds the report, so
            ' cancelling or closing the dialog does nothing.
            If DropDownListW.ShowDialog = True Then
                ' GetPercent runs before the report is created, so it runs ahead of the report's
                ' query on the percent columns.
                GetPercent()
                Dim Report As New ServiceReport
                Report.Connection1 = Settings1.SQLDataPath
                ' With no selection the handler leaves before a report window is created.
                If DropDownListW.cbGroupsList.SelectedIndex = -1 Then Exit Sub
                If DropDownListW.cbGroupsList.SelectedIndex = 0 Then
                    ' The status value is placed inside a quoted SQL literal, with each single
                    ' quote doubled so that a name such as O'Brien stays one literal.
                    Report.Query1 = "Select * from EquipmentList where Status = '" & DropDownListW.cbStatusList.SelectedValue.ToString.Replace("'", "''") & "'"
                ElseIf DropDownListW.cbGroupsList.SelectedIndex = 1 Then
                    ' Percent columns are compared as fractions, so 1.0 means 100 percent (past
                    ' due) and 0.9 means 90 percent. The comparisons are strict: a row at exactly
                    ' 0.9 does not appear under "Greater Than 90 Percent". A row needs only one of
                    ' the three percents over the threshold; for example, DayPercent 0.95 alone
                    ' matches index 2.
                    Report.Query1 = "Select * from EquipmentList where (EquipmentPercent > 1.0 Or TransPercent > 1.0 Or DayPercent > 1.0) and Status = '" & DropDownListW.cbStatusList.SelectedValue.ToString.Replace("'", "''") & "'"
                ElseIf DropDownListW.cbGroupsList.SelectedIndex = 2 Then
                    Report.Query1 = "Select * from EquipmentList where (EquipmentPercent > 0.9 or TransPercent > 0.9 or DayPercent > 0.9) and Status = '" & DropDownListW.cbStatusList.SelectedValue.ToString.Replace("'", "''") & "'"
                ElseIf DropDownListW.cbGroupsList.SelectedIndex = 3 Then
                    Report.Query1 = "Select * from EquipmentList where (EquipmentPercent > 0.8 or TransPercent > 0.8 or DayPercent > 0.8) and Status = '" & DropDownListW.cbStatusList.SelectedValue.ToString.Replace("'", "''") & "'"
                ElseIf DropDownListW.cbGroupsList.SelectedIndex = 4 Then
                    Report.Query1 = "Select * from EquipmentList where (EquipmentPercent > 0.7 or TransPercent > 0.7 or DayPercent > 0.7) and Status = '" & DropDownListW.cbStatusList.SelectedValue.ToString.Replace("'", "''") & "'"
                Else
                    ' Indices 5 and up are group names from the Groups table. The selected text is
                    ' matched against the Groups column and combined with the chosen status.
                    Report.Query1 = "Select * from EquipmentList where Groups = '" & DropDownListW.cbGroupsList.SelectedValue.ToString.Replace("'", "''") & "' and Status = '" & DropDownListW.cbStatusList.SelectedValue.ToString.Replace("'", "''") & "'"
                End If

                Dim ReportWindow As New ReportViewer
                ReportWindow.documentPreview1.DocumentSource = Report
                Report.CreateDocument()
                ReportWindow.Show()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Same flow as the fuel log handler: default to today and to the full equipment number range
    ''' taken from EquipmentList.
    ''' </summary>
    Private Sub biServiceLog_ItemClick(sender As Object, e As ItemClickEventArgs)
        Try
            Dim ServiceLog As New ServiceLog
            ServiceLog.Connection1 = Settings1.SQLDataPath
            ServiceLog.P1_StartDate.Value = Now.Date
            ServiceLog.P1_EndDate.Value = Now.Date
            ' Open connection.'
            Using connection As New SqlConnection(Settings1.SQLDataPath)
                ' Create new SqlCommand object.'
                Using cmd As New SqlCommand("Select MAX(EquipmentNumber),MIN(EquipmentNumber) from EquipmentList")
                    ' Create new SqlDataAdapter'
                    Using da As New SqlDataAdapter()
                        ' Use base class.'
                        cmd.Connection = connection
                        da.SelectCommand = cmd
                        Using dt As New DataTable()
                            da.Fill(dt)

                            For Each dsr As DataRow In dt.Rows
                                ServiceLog.P_EQNumber.Value = CInt(dsr(1))
                                ServiceLog.P_EQNumberEnd.Value = CInt(dsr(0))
                            Next
                        End Using
                    End Using
                End Using
            End Using
            Dim ReportWindow As New ReportViewer
            ReportWindow.documentPreview1.DocumentSource = ServiceLog
            ServiceLog.CreateDocument()
            ReportWindow.Show()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Service log for the equipment shown in tbEQ_Number only. Both ends of the range are that
    ''' number.
    ''' </summary>
    Private Sub btnViewServiceLogByNumber_Click(sender As Object, e As RoutedEventArgs) Handles btnViewServiceLogByNumber.Click
        Try
            Dim ServiceLog As New ServiceLog
            ServiceLog.Connection1 = Settings1.SQLDataPath
            ServiceLog.P1_StartDate.Value = Now.Date
            ServiceLog.P1_EndDate.Value = Now.Date
            ' CInt throws on empty or non-numeric text, which is reported by the Catch, so no
            ' report opens.
            ServiceLog.P_EQNumber.Value = CInt(tbEQ_Number.Text)
            ServiceLog.P_EQNumberEnd.Value = CInt(tbEQ_Number.Text)

            Dim ReportWindow As New ReportViewer
            ReportWindow.documentPreview1.DocumentSource = ServiceLog
            ServiceLog.CreateDocument()
            ReportWindow.Show()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' On the home view this prints the whole grid. Otherwise it builds an equipment report for the
    ''' single selected item.
    ''' </summary>
    Private Sub printItem_ItemClick(sender As Object, e As ItemClickEventArgs)
        Try
            If gbHome.Visibility = Visibility.Visible Then
                'Print all rows'
                DG2.View.ShowPrintPreview(Me)
            Else
                'Print single row'
                If cbEQ_List.SelectedIndex = -1 Then
                    ' Without a selected equipment item there is no number to report on, so the
                    ' handler stops here.
                    MsgBox("Please select an equipment number.", MsgBoxStyle.Information)
                    Exit Sub
                End If
                GetPercent()
                Dim Report As New EquipmentReport
                Report.Connection1 = Settings1.SQLDataPath
                ' The text goes through CInt and back to an invariant-culture string, so only an
                ' integer reaches the SQL text. For example, "42" becomes "EquipmentNumber = 42",
                ' and "abc" throws before any query is built.
                Report.Query1 = "Select * from EquipmentList where EquipmentNumber = " & CInt(tbEQ_Number.Text).ToString(Globalization.CultureInfo.InvariantCulture)
                Dim ReportWindow As New ReportViewer
                ReportWindow.documentPreview1.DocumentSource = Report
                Report.CreateDocument()
                ReportWindow.Show()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Equipment report with only two fixed choices, so group names begin at index 2. That is why
    ''' the Else branch below starts at index 2, unlike the service report.
    ''' </summary>
    Private Sub biEquipmentReport_ItemClick(sender As Object, e As ItemClickEventArgs)
        Try
            Dim DropDownListW As New DropDownListW
            ThemeManager.SetThemeName(DropDownListW, My.Settings.Theme)

            DropDownListW.cbGroupsList.Items.Clear()
            DropDownListW.cbGroupsList.Items.Add("All Groups")
            DropDownListW.cbGroupsList.Items.Add("All Groups Past Due")
            Using connection As New SqlConnection(Settings1.SQLDataPath)
                ' Create new SqlCommand object.'
                Using cmd As New SqlCommand("Select Name from Groups where Status=1 order by Name")
                    ' Create new SqlDataAdapter'
                    Using da As New SqlDataAdapter()
                        ' Use base class.'
                        cmd.Connection = connection
                        da.SelectCommand = cmd
                        Using dt As New DataTable()
                            da.Fill(dt)
                            For Each dsr As DataRow In dt.Rows
                                DropDownListW.cbGroupsList.Items.Add(CStr(dsr("Name")))
                            Next
                        End Using
                    End Using
                End Using
            End Using
            DropDownListW.cbGroupsList.SelectedIndex = 0

            If DropDownListW.ShowDialog = True Then
                GetPercent()
                Dim Report As New EquipmentReport
                Report.Connection1 = Settings1.SQLDataPath
                If DropDownListW.cbGroupsList.SelectedIndex = -1 Then Exit Sub
                If DropDownListW.cbGroupsList.SelectedIndex = 0 Then
                    Report.Query1 = "Select * from EquipmentList where Status = '" & DropDownListW.cbStatusList.SelectedValue.ToString.Replace("'", "''") & "'"
                ElseIf DropDownListW.cbGroupsList.SelectedIndex = 1 Then
                    Report.Query1 = "Select * from EquipmentList where (EquipmentPercent > 1.0 Or TransPercent > 1.0 Or DayPercent > 1.0) and Status = '" & DropDownListW.cbStatusList.SelectedValue.ToString.Replace("'", "''") & "'"
                Else
                    Report.Query1 = "Select * from EquipmentList where Groups = '" & DropDownListW.cbGroupsList.SelectedValue.ToString.Replace("'", "''") & "' and Status = '" & DropDownListW.cbStatusList.SelectedValue.ToString.Replace("'", "''") & "'"
                End If

                Dim ReportWindow As New ReportViewer
                ReportWindow.documentPreview1.DocumentSource = Report
                Report.CreateDocument()
                ReportWindow.Show()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Mileage and hours report. Its filter list and query selection are the same as the equipment
    ''' report's, with two fixed choices followed by group names.
    ''' </summary>
    Private Sub biCurrentReadingReport_ItemClick(sender As Object, e As ItemClickEventArgs)
        Try
            Dim DropDownListW As New DropDownListW
            ThemeManager.SetThemeName(DropDownListW, My.Settings.Theme)

            DropDownListW.cbGroupsList.Items.Clear()
            DropDownListW.cbGroupsList.Items.Add("All Groups")
            DropDownListW.cbGroupsList.Items.Add("All Groups Past Due")
            Using connection As New SqlConnection(Settings1.SQLDataPath)
                ' Create new SqlCommand object.'
                Using cmd As New SqlCommand("Select Name from Groups where Status=1 order by Name")
                    ' Create new SqlDataAdapter'
                    Using da As New SqlDataAdapter()
                        ' Use base class.'
                        cmd.Connection = connection
                        da.SelectCommand = cmd
                        Using dt As New DataTable()
                            da.Fill(dt)
                            For Each dsr As DataRow In dt.Rows
                                DropDownListW.cbGroupsList.Items.Add(CStr(dsr("Name")))
                            Next
                        End Using
                    End Using
                End Using
            End Using
            DropDownListW.cbGroupsList.SelectedIndex = 0

            If DropDownListW.ShowDialog = True Then
                GetPercent()
                Dim Report As New Mileage_Hours_Report
                Report.Connection1 = Settings1.SQLDataPath
                If DropDownListW.cbGroupsList.SelectedIndex = -1 Then Exit Sub
                If DropDownListW.cbGroupsList.SelectedIndex = 0 Then
                    Report.Query1 = "Select * from EquipmentList where Status = '" & DropDownListW.cbStatusList.SelectedValue.ToString.Replace("'", "''") & "'"
                ElseIf DropDownListW.cbGroupsList.SelectedIndex = 1 Then
                    Report.Query1 = "Select * from EquipmentList where (EquipmentPercent > 1.0 Or TransPercent > 1.0 Or DayPercent > 1.0) and Status = '" & DropDownListW.cbStatusList.SelectedValue.ToString.Replace("'", "''") & "'"
                Else
                    Report.Query1 = "Select * from EquipmentList where Groups = '" & DropDownListW.cbGroupsList.SelectedValue.ToString.Replace("'", "''") & "' and Status = '" & DropDownListW.cbStatusList.SelectedValue.ToString.Replace("'", "''") & "'"
                End If

                Dim ReportWindow As New ReportViewer
                ReportWindow.documentPreview1.DocumentSource = Report
                Report.CreateDocument()
                ReportWindow.Show()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    Private Sub biEmployeesTable_ItemClick(sender As Object, e As ItemClickEventArgs)
        ' Levels 0, 1 and 2 are refused, and 0 gets the login prompt. Any other level value
        ' passes, so a new level number would be allowed in unless it is added here.
        If UserAccessLevel = 1 Or UserAccessLevel = 2 Or UserAccessLevel = 0 Then
            If UserAccessLevel = 0 Then
                MsgBox("Please login to access the selected resource.", MsgBoxStyle.Exclamation)
            Else
                MsgBox("You don't have permission to access the selected resource.", MsgBoxStyle.Exclamation)
            End If
            Exit Sub
        End If
        Dim EmployeesWindow As New Data
        EmployeesWindow.Title = "Add/Edit Employees"
        EmployeesWindow.TableName = "Employees"
        EmployeesWindow.CmdString1 = "SELECT * FROM Employees order by Employee_Name"
        If EmployeesWindow.ShowDialog = True Then
        End If

    End Sub
    Private Sub biUsersTable_ItemClick(sender As Object, e As ItemClickEventArgs)
        If UserAccessLevel = 1 Or UserAccessLevel = 2 Or UserAccessLevel = 0 Then
            If UserAccessLevel = 0 Then
                MsgBox("Please login to access the selected resource.", MsgBoxStyle.Exclamation)
            Else
                MsgBox("You don't have permission to access the selected resource.", MsgBoxStyle.Exclamation)
            End If
            Exit Sub
        End If
        Dim UsersWindow As New Data
        UsersWindow.Title = "Add/Edit Users"
        UsersWindow.TableName = "Users"
        UsersWindow.CmdString1 = "SELECT * FROM Users order by Name1"
        If UsersWindow.ShowDialog = True Then
        End If
    End Sub
    Private Sub biEquipmentListTable_ItemClick(sender As Object, e As ItemClickEventArgs)
        If UserAccessLevel = 1 Or UserAccessLevel = 2 Or UserAccessLevel = 0 Then
            If UserAccessLevel = 0 Then
                MsgBox("Please login to access the selected resource.", MsgBoxStyle.Exclamation)
            Else
                MsgBox("You don't have permission to access the selected resource.", MsgBoxStyle.Exclamation)
            End If
            Exit Sub
        End If
        ' When RegKeyUser differs from RegKey, the equipment list window is blocked once
        ' EquipmentList holds 10 or more rows. For example, 9 rows still opens the editor, while
        ' 10 shows the message and exits. Rows are counted by loading the whole table.
        If RegKeyUser <> RegKey Then
            Using connection As New SqlConnection(Settings1.SQLDataPath)
                ' Create new SqlCommand object.'
                Using cmd As New SqlCommand("Select * from EquipmentList")
                    ' Create new SqlDataAdapter'
                    Using da As New SqlDataAdapter()
                        ' Use base class.'
                        cmd.Connection = connection
                        da.SelectCommand = cmd
                        Using dt As New DataTable()
                            da.Fill(dt)
                            If dt.Rows.Count >= 10 Then
                                MsgBox("You have reached the max amount of equipment items.", MsgBoxStyle.OkOnly)
                                Exit Sub
                            End If
                        End Using
                    End Using
                End Using
            End Using
        End If

        Dim EquipmentListWindow As New Data
        EquipmentListWindow.Title = "Equipment List"
        EquipmentListWindow.TableName = "EquipmentList"
        EquipmentListWindow.CmdString1 = "SELECT * FROM EquipmentList order by EquipmentNumber"
        If EquipmentListWindow.ShowDialog = True Then
        End If
    End Sub
    Private Sub biServiceLogTable_ItemClick(sender As Object, e As ItemClickEventArgs)
        If UserAccessLevel = 1 Or UserAccessLevel = 2 Or UserAccessLevel = 0 Then
            If UserAccessLevel = 0 Then
                MsgBox("Please login to access the selected resource.", MsgBoxStyle.Exclamation)
            Else
                MsgBox("You don't have permission to access the selected resource.", MsgBoxStyle.Exclamation)
            End If
            Exit Sub
        End If

        ' Both dates default to today, so accepting the dialog unchanged shows a single day's log.
        Dim DateRangeWindow As New DateRangeWindow
        DateRangeWindow.tbStartDate.EditValue = Now.Date
        DateRangeWindow.tbEndDate.EditValue = Now.Date
        If DateRangeWindow.ShowDialog = True Then
            Dim ServiceLogWindow As New Data
            ' The parameters are typed as Date and take .Date, so the time of day is dropped.
            ' Combined with >= and <= in the command, both end days are included.
            ServiceLogWindow.CmdParameters = {New SqlParameter("@StartDate", SqlDbType.Date) With {.Value = DateRangeWindow.tbStartDate.DateTime.Date},
                                              New SqlParameter("@EndDate", SqlDbType.Date) With {.Value = DateRangeWindow.tbEndDate.DateTime.Date}}
            ServiceLogWindow.Title = "Service Log"
            ServiceLogWindow.TableName = "ServiceLog"
            ServiceLogWindow.CmdString1 = "SELECT * FROM ServiceLog where DateStamp >= @StartDate and DateStamp <= @EndDate order by EquipmentNumber"
            If ServiceLogWindow.ShowDialog = True Then
                Using connection As New SqlConnection(Settings1.SQLDataPath)
                End Using
            End If
        End If
    End Sub
    ''' <summary>
    ''' After the Groups editor closes with True, cbGroup is reloaded with active groups, so edits
    ''' to names or status show up without restarting.
    ''' </summary>
    Private Sub biGroupTable_ItemClick(sender As Object, e As ItemClickEventArgs)
        If UserAccessLevel = 1 Or UserAccessLevel = 2 Or UserAccessLevel = 0 Then
            If UserAccessLevel = 0 Then
                MsgBox("Please login to access the selected resource.", MsgBoxStyle.Exclamation)
            Else
                MsgBox("You don't have permission to access the selected resource.", MsgBoxStyle.Exclamation)
            End If
            Exit Sub
        End If

        Dim GroupsWindow As New Data
        GroupsWindow.Title = "Groups"
        GroupsWindow.TableName = "Groups"
        GroupsWindow.CmdString1 = "SELECT * FROM Groups order by Name"
        If GroupsWindow.ShowDialog = True Then
            Using connection As New SqlConnection(Settings1.SQLDataPath)
                ' Create new SqlCommand object.'
                Using cmd As New SqlCommand("Select Name from Groups where Status=1 order by Name")
                    ' Create new SqlDataAdapter'
                    Using da As New SqlDataAdapter()
                        ' Use base class.'
                        cmd.Connection = connection
                        da.SelectCommand = cmd
                        Using dt As New DataTable()
                            da.Fill(dt)
                            cbGroup.ItemsSource = dt.DefaultView
                            ' Display and value both use Name, so cbGroup's selected value is the
                            ' group name itself, the same text the group reports match against the
                            ' Groups column.
                            cbGroup.DisplayMemberPath = "Name"
                            cbGroup.SelectedValuePath = "Name"
                        End Using
                    End Using
                End Using
            End Using
        End If
    End Sub

#End Region

End Class
End Namespace
