' Manages equipment records and service entries in the main window by reading and writing the
' EquipmentList and ServiceLog tables. Picking an ID in cbEQID1_List loads that equipment row into
' the edit fields and works out how far it has run through its mileage, transmission and day
' service intervals. biAddService_ItemClick fills the add-service combos and shows that panel.
' From there the chain runs cbEQ1_List, then cbEQID2_List, which loads the row and stores
' LastServiceHold, LastTransServiceHold and HoldFuelType. btnASSave_Click then writes two updates
' and one log insert in one transaction and clears the panel. Each step reads the selection left
' by the step before it.
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Printing
Imports DevExpress.Xpf.Ribbon
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraPrinting
Imports Microsoft.Win32
Imports System.Management
Imports System.DateTime
Imports System.Data.SqlClient
Imports System.Windows.Media
Namespace Equipment_Service
Partial Public Class MainWindow
    Inherits ThemedWindow

    ''' <summary>
    ''' Fills the equipment edit form from the single EquipmentList row that matches the number
    ''' chosen in cbEQ_List and the ID chosen here. It also shows three service-progress
    ''' percentages, each coloured red once it passes 100%.
    ''' </summary>
    Private Sub cbEQID1_List_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles cbEQID1_List.SelectionChanged

        Try
            ' Setting the index to -1 to clear the selection fires this event too. Returning here
            ' stops a lookup from running with no selected value.
            If cbEQID1_List.SelectedIndex = -1 Then
                Exit Sub
            End If
            Using SQLCnx As New SqlConnection(SQLDataPath)
                Using SQLCmd As New SqlCommand("Select * from EquipmentList where EquipmentNumber = @EquipmentNumber and ID = @ID")
                    ' The number comes from cbEQ_List, not from this combo. If cbEQ_List has
                    ' nothing selected, SelectedValue is Nothing and ToString throws, and the
                    ' catch below reports it.
                    SQLCmd.Parameters.AddWithValue("@EquipmentNumber", cbEQ_List.SelectedValue.ToString)
                    SQLCmd.Parameters.AddWithValue("@ID", cbEQID1_List.SelectedValue.ToString)
                    Using SQLDtA As New SqlDataAdapter
                        SQLCmd.Connection = SQLCnx
                        SQLDtA.SelectCommand = SQLCmd
                        Using DtTbl As New DataTable()
                            SQLDtA.Fill(DtTbl)
                            For Each DtRw As DataRow In DtTbl.Rows
                                lbID1.Content = DtRw("ID").ToString
                                tbEQ_Number.Text = DtRw("EquipmentNumber").ToString
                                tbEQ_Number.SelectAll()
                                tbEQ_Number.Focus()
                                tbDescription.Text = DtRw("Description").ToString
                                ' The combo items must be DataRowViews, or the cast in the loop
                                ' throws. The first column is matched as text against the stored
                                ' value. The loop does not stop at a hit, so the last match wins,
                                ' and with no match the combo keeps its previous selection.
                                Dim GroupIndex As Integer = 0
                                For Each Rw As System.Data.DataRowView In cbGroup.Items
                                    If Rw(0).ToString = DtRw("Groups").ToString Then
                                        cbGroup.SelectedIndex = GroupIndex
                                    End If
                                    GroupIndex += 1
                                Next
                                Dim CategoryIndex As Integer = 0
                                For Each Rw As System.Data.DataRowView In cbCategory.Items
                                    If Rw(0).ToString = DtRw("Category").ToString Then
                                        cbCategory.SelectedIndex = CategoryIndex
                                    End If
                                    CategoryIndex += 1
                                Next
                                Dim TypeIndex As Integer = 0
                                For Each Rw As System.Data.DataRowView In cbType.Items
                                    If Rw(0).ToString = DtRw("Type").ToString Then
                                        cbType.SelectedIndex = TypeIndex
                                    End If
                                    TypeIndex += 1
                                Next
                                Dim StatusIndex As Integer = 0
                                For Each Rw As System.Data.DataRowView In cbStatus.Items
                                    If Rw(0).ToString = DtRw("Status").ToString Then
                                        cbStatus.SelectedIndex = StatusIndex
                                    End If
                                    StatusIndex += 1
                                Next
                                tbManufacturer.Text = DtRw("Manufacturer").ToString
                                tbModel.Text = DtRw("Model").ToString
                                tbYear.Text = DtRw("Year").ToString
                                tbSerial_VIN.Text = DtRw("Serial_VIN_Number").ToString
                                Dim FuelIndex As Integer = 0
                                For Each Rw As System.Data.DataRowView In cbFuel.Items
                                    If Rw(0).ToString = DtRw("Fuel").ToString Then
                                        cbFuel.SelectedIndex = FuelIndex
                                    End If
                                    FuelIndex += 1
                                Next
                                tbLicense.Text = DtRw("License").ToString
                                tbBillRate.Text = DtRw("Bill_Rate").ToString
                                tbEQ_Service_Miles.Text = DtRw("Equipment_Service_Miles").ToString
                                tbTrans_Service_Miles.Text = DtRw("Trans_Service_Miles").ToString
                                tbService_Days.Text = DtRw("Service_Days").ToString
                                tbCurrentMiles.Text = DtRw("Current_Miles").ToString
                                tbLast_Service_Miles.Text = DtRw("Last_Service_Miles").ToString
                                tbLast_Trans_Service_Miles.Text = DtRw("Last_Trans_Service_Miles").ToString
                                ' CDate and CDbl throw on a DBNull column. So a row with an empty
                                ' date or mileage field stops the fill part-way, and the catch
                                ' reports it.
                                tbLast_Service_Date.EditValue = CDate(DtRw("Last_Service_Date"))
                                tbPurchaseDate.EditValue = CDate(DtRw("Purchase_Date"))
                                ' The interval cancels out, leaving (Current - LastService) /
                                ' Interval. For example, with 12,500 current, 10,000 at last
                                ' service and a 3,000 interval, this gives 2,500 / 3,000 = 0.8333,
                                ' shown as 83.33% in blue. Double division by a zero interval does
                                ' not throw.
                                Dim NXS1 As Double = ((CDbl(DtRw("Current_Miles")) + CDbl(DtRw("Equipment_Service_Miles"))) - (CDbl(DtRw("Last_Service_Miles")) + CDbl(DtRw("Equipment_Service_Miles")))) / CDbl(DtRw("Equipment_Service_Miles"))
                                tbNextService1.Text = FormatPercent(NXS1, 2)
                                If NXS1 > 1 Then
                                    tbNextService1.Foreground = Brushes.Red
                                Else
                                    tbNextService1.Foreground = Brushes.Blue
                                End If
                                ' Same ratio for the transmission interval: (Current - LastTrans)
                                ' / TransInterval. Above 1 means the transmission interval has
                                ' been overrun.
                                Dim NXS1Trans As Double = ((CDbl(DtRw("Current_Miles")) + CDbl(DtRw("Trans_Service_Miles"))) - (CDbl(DtRw("Last_Trans_Service_Miles")) + CDbl(DtRw("Trans_Service_Miles")))) / CDbl(DtRw("Trans_Service_Miles"))
                                tbNextTransService1.Text = FormatPercent(NXS1Trans, 2)
                                If NXS1Trans > 1 Then
                                    tbNextTransService1.Foreground = Brushes.Red
                                Else
                                    tbNextTransService1.Foreground = Brushes.Blue
                                End If
                                ' The result is the whole days from now until the due date (last
                                ' service plus Service_Days). It is negative once the due date has
                                ' passed.
                                Dim DaysUntilDue As Double = DateDiff(DateInterval.Day, Now, CDate(DtRw("Last_Service_Date")).AddDays(CDbl(DtRw("Service_Days"))))
                                ' The first DateDiff is Service_Days itself, so this is days
                                ' elapsed since the last service divided by the interval. For
                                ' example, with 90 days and a service 45 days ago, DaysUntilDue is
                                ' 45 and (90 - 45) / 90 gives 50.00%. A service 100 days ago gives
                                ' (90 + 10) / 90 = 111.11%, shown in red.
                                Dim DayPercent As Double = (DateDiff(DateInterval.Day, DateTime.Now, DateTime.Now.AddDays(CDbl(DtRw("Service_Days")))) - DaysUntilDue) / CInt(DtRw("Service_Days"))
                                tbNext90Day.Text = FormatPercent(DayPercent, 2)
                                ' The label shows the row's own interval, for example "90 Day", so
                                ' it is not fixed at 90.
                                lb90Day.Content = CStr(DtRw("Service_Days")) + " Day"
                                If DayPercent > 1 Then
                                    tbNext90Day.Foreground = Brushes.Red
                                Else
                                    tbNext90Day.Foreground = Brushes.Blue
                                End If

                            Next
                        End Using
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' Any failure, including a type conversion on a bad column value, is shown as the full
            ' exception text.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' One handler serves all three radio buttons. The equipment number can be typed only in add
    ''' mode; update and delete keep it read-only. The checks are independent, so with none checked
    ''' the box keeps its last state.
    ''' </summary>
    Private Sub rbAddNewEquipment_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles rbAddNewEquipment.Click, rbUpdateEquipment.Click, rbDeleteEquipment.Click

        Try
            If rbAddNewEquipment.IsChecked = True Then
                tbEQ_Number.IsReadOnly = False
            End If
            If rbUpdateEquipment.IsChecked = True Then
                tbEQ_Number.IsReadOnly = True
            End If
            If rbDeleteEquipment.IsChecked = True Then
                tbEQ_Number.IsReadOnly = True
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Loads the three add-service combos, then hides other panels through Hide_Reset_Stuff and
    ''' shows the add-service group.
    ''' </summary>
    Private Sub biAddService_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.Xpf.Bars.ItemClickEventArgs)
        ' With On Error Resume Next, a failing query or binding is skipped, not reported. The
        ' panel is still shown, possibly with empty or stale combos.
        On Error Resume Next
        ' All three queries share one unopened connection. SqlDataAdapter.Fill opens and closes it
        ' around each query.
        Using SQLCnx As New SqlConnection(SQLDataPath)
            ' Only Active equipment is offered, with each number listed once even when several IDs
            ' share it. The IDs are picked in the next combo.
            Using SQLCmd As New SqlCommand("Select DISTINCT EquipmentNumber from EquipmentList where Status='Active' order by EquipmentNumber")
                Using SQLDA As New SqlDataAdapter
                    SQLCmd.Connection = SQLCnx
                    SQLDA.SelectCommand = SQLCmd
                    Using DTBL As New DataTable()
                        SQLDA.Fill(DTBL)
                        cbEQ1_List.ItemsSource = DTBL.DefaultView
                        cbEQ1_List.DisplayMemberPath = "EquipmentNumber"
                        cbEQ1_List.SelectedValuePath = "EquipmentNumber"
                    End Using
                End Using
            End Using
            ' Canned note texts. Choosing one appends it to the notes box through
            ' cbInsertDefaultNote_SelectionChanged.
            Using SQLCmd As New SqlCommand("Select Default_Note from DefaultNote order by Default_Note")
                Using SQLDA As New SqlDataAdapter
                    SQLCmd.Connection = SQLCnx
                    SQLDA.SelectCommand = SQLCmd
                    Using DTBL As New DataTable()
                        SQLDA.Fill(DTBL)
                        cbInsertDefaultNote.ItemsSource = DTBL.DefaultView
                        cbInsertDefaultNote.DisplayMemberPath = "Default_Note"
                        cbInsertDefaultNote.SelectedValuePath = "Default_Note"
                    End Using
                End Using
            End Using
            ' Employee names for the serviced-by combo. The value saved is the name itself.
            Using SQLCmd As New SqlCommand("Select Employee_Name from Employees order by Employee_Name")
                Using SQLDA As New SqlDataAdapter
                    SQLCmd.Connection = SQLCnx
                    SQLDA.SelectCommand = SQLCmd
                    Using DTBL As New DataTable()
                        SQLDA.Fill(DTBL)
                        cbASServicedBy.ItemsSource = DTBL.DefaultView
                        cbASServicedBy.DisplayMemberPath = "Employee_Name"
                        cbASServicedBy.SelectedValuePath = "Employee_Name"
                    End Using
                End Using
            End Using
        End Using
        Hide_Reset_Stuff()
        gbAddService.Visibility = Visibility.Visible
    End Sub

    ''' <summary>
    ''' Lists every ID stored under the chosen equipment number, labelled by category. This query
    ''' does not filter on Status. An inactive ID therefore appears here, but the active-only lookup
    ''' in cbEQID2_List_SelectionChanged finds no row for it.
    ''' </summary>
    Private Sub cbEQ1_List_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles cbEQ1_List.SelectionChanged

        Try
            If cbEQ1_List.SelectedIndex = -1 Then
                Exit Sub
            End If
            Using SQLCnx As New SqlConnection(SQLDataPath)
                Using SQLCmd As New SqlCommand("Select ID,Category from EquipmentList where EquipmentNumber = @EquipmentNumber order by ID")
                    SQLCmd.Parameters.AddWithValue("@EquipmentNumber", cbEQ1_List.SelectedValue.ToString)
                    Using SQLDA As New SqlDataAdapter
                        SQLCmd.Connection = SQLCnx
                        SQLDA.SelectCommand = SQLCmd
                        Using DTBL As New DataTable()
                            SQLDA.Fill(DTBL)
                            cbEQID2_List.ItemsSource = DTBL.DefaultView
                            cbEQID2_List.DisplayMemberPath = "Category"
                            cbEQID2_List.SelectedValuePath = "ID"
                        End Using
                    End Using
                End Using
            End Using
            ' With exactly one ID, it is selected automatically. That fires
            ' cbEQID2_List_SelectionChanged, so the service fields fill without a second pick.
            If cbEQID2_List.Items.Count = 1 Then
                cbEQID2_List.SelectedIndex = 0
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Loads the chosen active equipment row into the add-service fields. It also keeps the
    ''' last-service mileages and fuel type in shared fields, and btnASSave_Click sends HoldFuelType
    ''' as the log's FuelType.
    ''' </summary>
    Private Sub cbEQID2_List_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles cbEQID2_List.SelectionChanged

        Try
            ' Both combos need a selection, because the query keys on number and ID together. Or
            ' evaluates both sides, which is harmless here.
            If cbEQ1_List.SelectedIndex = -1 Or cbEQID2_List.SelectedIndex = -1 Then
                Exit Sub
            End If
            Using SQLCnx As New SqlConnection(SQLDataPath)
                Using SQLCmd As New SqlCommand("Select * from EquipmentList where Status='Active' and EquipmentNumber = @EquipmentNumber and ID = @ID")
                    SQLCmd.Parameters.AddWithValue("@EquipmentNumber", cbEQ1_List.SelectedValue.ToString)
                    SQLCmd.Parameters.AddWithValue("@ID", cbEQID2_List.SelectedValue.ToString)
                    Using SQLDtA As New SqlDataAdapter
                        SQLCmd.Connection = SQLCnx
                        SQLDtA.SelectCommand = SQLCmd
                        Using DtTbl As New DataTable()
                            SQLDtA.Fill(DtTbl)
                            ' If no active row matches, the loop body never runs. The fields then
                            ' keep whatever the previous selection put there.
                            For Each DtRw As DataRow In DtTbl.Rows
                                lbID2.Content = DtRw("ID").ToString
                                tbCategoryServiceLog.Text = DtRw("Category").ToString
                                tbGroupsServiceLog.Text = DtRw("Groups").ToString
                                tbASCurrentMiles.Text = DtRw("Current_Miles").ToString
                                tbASLast_Service_Miles.Text = DtRw("Last_Service_Miles").ToString
                                LastServiceHold = DtRw("Last_Service_Miles").ToString
                                tbASLast_Trans_Service_Miles.Text = DtRw("Last_Trans_Service_Miles").ToString
                                LastTransServiceHold = DtRw("Last_Trans_Service_Miles").ToString
                                tbASLast_Service_Date.EditValue = CDate(DtRw("Last_Service_Date"))
                                HoldFuelType = DtRw("Fuel").ToString
                            Next
                        End Using
                    End Using
                End Using
            End Using
            ' Selects and focuses the current-miles box, so a new reading can be typed straight
            ' over the loaded value.
            tbASCurrentMiles.SelectAll()
            tbASCurrentMiles.Focus()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Saves one service entry. It first checks permission, then the network, then possibly a row
    ''' cap. It then updates the equipment's last-service values, inserts a ServiceLog row and sets
    ''' the current miles, and clears the form only after the commit.
    ''' </summary>
    Private Sub btnASSave_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnASSave.Click

        Try
            ' Access level 0 is treated as not logged in and 1 as lacking permission. Both stop
            ' the save before any database work.
            If UserAccessLevel = 1 Or UserAccessLevel = 0 Then
                If UserAccessLevel = 0 Then
                    MsgBox("Please login to access the selected resource.", MsgBoxStyle.Exclamation)
                Else
                    MsgBox("You don't have permission to access the selected resource.", MsgBoxStyle.Exclamation)
                End If
                Exit Sub
            End If
            If My.Computer.Network.IsAvailable = False Then
                MsgBox("Please check your network connection.", MsgBoxStyle.Exclamation)
                Exit Sub
            End If
            ' When RegKeyUser differs from RegKey, the whole ServiceLog table is loaded just to
            ' count it. The save stops once it holds 3000 or more rows.
            If RegKeyUser <> RegKey Then
                Using SQLCnx As New SqlConnection(SQLDataPath)
                    Using SQLCmd As New SqlCommand("Select * from ServiceLog")
                        Using SQLDtA As New SqlDataAdapter
                            SQLCmd.Connection = SQLCnx
                            SQLDtA.SelectCommand = SQLCmd
                            Using DtTbl As New DataTable()
                                SQLDtA.Fill(DtTbl)
                                If DtTbl.Rows.Count >= 3000 Then
                                    MsgBox("You have reached the max amount of service logs.")
                                    Exit Sub
                                End If
                            End Using
                        End Using
                    End Using
                End Using
            End If

            ' These three statements run on one connection in one transaction. If a later one
            ' throws, Commit is never reached, closing the connection rolls the earlier ones back,
            ' and the form keeps its entries, because the reset below is skipped.
            Using SQLCnx As New SqlConnection(SQLDataPath)
                SQLCnx.Open()
                Dim SQLTrn As SqlTransaction = SQLCnx.BeginTransaction()
                Dim CmdTxt As String = ""
                CmdTxt = "UPDATE EquipmentList SET Last_Service_Miles = @Last_Service_Miles,
                                                   Last_Trans_Service_Miles = @Last_Trans_Service_Miles,
                                                   Last_Service_Date = @Last_Service_Date
                                                   where Status='Active' and EquipmentNumber = @EquipmentNumber and ID = @ID"
                Using SQLCmd As New SqlCommand(CmdTxt, SQLCnx, SQLTrn)
                    SQLCmd.Parameters.AddWithValue("@EquipmentNumber", cbEQ1_List.SelectedValue.ToString)
                    ' The ID is read from the label set by cbEQID2_List_SelectionChanged, not from
                    ' the combo, so it names the row that was actually loaded.
                    SQLCmd.Parameters.AddWithValue("@ID", CStr(lbID2.Content))
                    ' CInt throws on non-numeric text before this command runs, so nothing is
                    ' written. It rounds halves to even: "1234.5" becomes 1234.
                    SQLCmd.Parameters.Add(New SqlParameter("@Last_Service_Miles", SqlDbType.Int)).Value = CInt(tbASLast_Service_Miles.Text)
                    SQLCmd.Parameters.Add(New SqlParameter("@Last_Trans_Service_Miles", SqlDbType.Int)).Value = CInt(tbASLast_Trans_Service_Miles.Text)
                    SQLCmd.Parameters.Add(New SqlParameter("@Last_Service_Date", SqlDbType.Date)).Value = tbASLast_Service_Date.DateTime.Date
                    ' This parameter is added to the command but does not appear in its text.
                    SQLCmd.Parameters.Add(New SqlParameter("@Date", SqlDbType.Date)).Value = Now.Date
                    SQLCmd.ExecuteNonQuery()
                End Using
                Dim StrService As String = ""
                StrService = "INSERT INTO ServiceLog (EquipmentNumber, Category, Groups, Current_Miles, Fuel, FuelType, Last_Service_Miles, Last_Trans_Service_Miles, Last_Service_Date, Notes, Service_Hours, Serviced_By, DateStamp)VALUES (@EquipmentNumber,@Category,@Groups,@Current_Miles,@Fuel,@FuelType,@Last_Service_Miles,@Last_Trans_Service_Miles,@Last_Service_Date,@Notes,@Service_Hours,@Serviced_By,@DateStamp)"
                Using SQLCmd As New SqlCommand(StrService, SQLCnx, SQLTrn)
                    ' The string is converted to int only when the command runs. A non-numeric
                    ' equipment number fails here, and the EquipmentList update above is rolled
                    ' back with the transaction.
                    SQLCmd.Parameters.Add(New SqlParameter("@EquipmentNumber", SqlDbType.Int)).Value = cbEQ1_List.SelectedValue.ToString
                    SQLCmd.Parameters.Add(New SqlParameter("@Category", SqlDbType.VarChar)).Value = tbCategoryServiceLog.Text
                    SQLCmd.Parameters.Add(New SqlParameter("@Groups", SqlDbType.VarChar)).Value = tbGroupsServiceLog.Text
                    SQLCmd.Parameters.Add(New SqlParameter("@Current_Miles", SqlDbType.Int)).Value = CInt(tbASCurrentMiles.Text)
                    ' Fuel and service hours are parsed as Double, so decimal amounts such as 12.5
                    ' are kept. Empty text throws in CDbl.
                    SQLCmd.Parameters.Add(New SqlParameter("@Fuel", SqlDbType.Float)).Value = CDbl(tbASFuel.Text)
                    ' The fuel type is taken from the equipment row loaded earlier, not from any
                    ' box on this form.
                    SQLCmd.Parameters.Add(New SqlParameter("@FuelType", SqlDbType.VarChar)).Value = HoldFuelType
                    SQLCmd.Parameters.Add(New SqlParameter("@Last_Service_Miles", SqlDbType.Int)).Value = CInt(tbASLast_Service_Miles.Text)
                    SQLCmd.Parameters.Add(New SqlParameter("@Last_Trans_Service_Miles", SqlDbType.Int)).Value = CInt(tbASLast_Trans_Service_Miles.Text)
                    SQLCmd.Parameters.Add(New SqlParameter("@Last_Service_Date", SqlDbType.Date)).Value = tbASLast_Service_Date.DateTime.Date
                    SQLCmd.Parameters.Add(New SqlParameter("@Notes", SqlDbType.VarChar)).Value = tbASNotes.Text
                    SQLCmd.Parameters.Add(New SqlParameter("@Service_Hours", SqlDbType.Float)).Value = CDbl(tbASServiceHours.Text)
                    ' When no employee is chosen, an empty string is stored, not NULL.
                    If cbASServicedBy.SelectedIndex = -1 Then
                        SQLCmd.Parameters.Add(New SqlParameter("@Serviced_By", SqlDbType.VarChar)).Value = ""
                    Else
                        SQLCmd.Parameters.Add(New SqlParameter("@Serviced_By", SqlDbType.VarChar)).Value = cbASServicedBy.SelectedValue.ToString
                    End If
                    SQLCmd.Parameters.Add(New SqlParameter("@DateStamp", SqlDbType.Date)).Value = Now.Date
                    SQLCmd.ExecuteNonQuery()
                End Using
                Dim CmdTxtCurrentMiles As String = ""
                ' This filters only on number and Status, with no ID. So every active row sharing
                ' the equipment number receives the new current miles.
                CmdTxtCurrentMiles = "UPDATE EquipmentList SET Current_Miles = @Current_Miles
                                                   where Status='Active' and EquipmentNumber = @EquipmentNumber"
                Using SQLCmdCurrentMiles As New SqlCommand(CmdTxtCurrentMiles, SQLCnx, SQLTrn)
                    SQLCmdCurrentMiles.Parameters.AddWithValue("@EquipmentNumber", cbEQ1_List.SelectedValue.ToString)
                    SQLCmdCurrentMiles.Parameters.Add(New SqlParameter("@Current_Miles", SqlDbType.Int)).Value = CInt(tbASCurrentMiles.Text)
                    SQLCmdCurrentMiles.ExecuteNonQuery()
                End Using
                ' Only this commit makes all three changes permanent.
                SQLTrn.Commit()
            End Using
            ' The reset runs only after a successful commit. Clearing cbEQ1_List and cbEQID2_List
            ' fires their handlers, which return at their -1 checks.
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
            ' The two checkboxes and their "Not Serviced" captions are put back to their unchecked
            ' starting state.
            cbASLastService.IsChecked = False
            cbASLastTransService.IsChecked = False
            cbASLastService.Content = "Not Serviced"
            cbASLastTransService.Content = "Not Serviced"
            tbASServiceHours.Text = "0"
            cbASServicedBy.SelectedIndex = -1
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Appends the chosen default note to the notes box, adding a space only when text is already
    ''' there. For example, "Oil changed" plus "Filters replaced" gives "Oil changed Filters
    ''' replaced".
    ''' </summary>
    Private Sub cbInsertDefaultNote_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles cbInsertDefaultNote.SelectionChanged

        Try
            If cbInsertDefaultNote.SelectedIndex = -1 Then
                Exit Sub
            End If
            If tbASNotes.Text.Length > 0 Then
                tbASNotes.Text += " " + cbInsertDefaultNote.SelectedValue.ToString
            Else
                tbASNotes.Text += cbInsertDefaultNote.SelectedValue.ToString
            End If
            ' Clearing the selection lets the same note be picked again. The event this raises
            ' returns at the -1 check above, so nothing is appended twice.
            cbInsertDefaultNote.SelectedIndex = -1
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

End Class
End Namespace
