' Maintains the EquipmentList table from the main window. ShowEquipmentForm fills the
' equipment-number combo and the Group, Type, Status, Category and Fuel combos from SQL tables,
' then shows the equipment group box. Picking a number in cbEQ_List loads that number's ID and
' Category rows into cbEQID1_List. The save button then inserts, updates or deletes one row,
' depending on which radio button is checked, rebinds the number list and resets the fields. All
' methods share the form controls, the connection string in Settings1.SQLDataPath and the ID held
' in lbID1.
Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.Win32
Imports System.Deployment.Application
Imports System.Windows
Imports System.Windows.Threading

Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Navigation
Imports DevExpress.Xpf.Ribbon
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Accordion
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.LayoutControl
Imports DevExpress.Xpf.Layout
Imports DevExpress.DXperience.Demos
Imports DevExpress.Xpf.Printing
Imports DevExpress.Xpf.DocumentViewer
Imports DevExpress.Xpf.Core.Native
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraPrinting
Imports DevExpress.DataAccess.Sql

Namespace Equipment_Service

Partial Public Class MainWindow
    Inherits DevExpress.Xpf.Core.ThemedWindow


#Region "Processing Routine"

    ''' <summary>
    ''' Runs a chain of checks, any of which ends the method with a message: access level, network,
    ''' radio choice, then the row limit for adds. It then makes one write on a single open
    ''' connection and rebinds cbEQ_List on that same connection. The fields are cleared only when
    ''' every step succeeds, so any exit or exception leaves the user's input in place.
    ''' </summary>
    Private Sub btnEquipmentSaveUpdate_Click(sender As Object, e As RoutedEventArgs) Handles btnEquipmentSaveUpdate.Click

        Try

            ' Only levels 0 and 1 are turned away: 0 gets the login message and 1 the permission
            ' message. Any other value, for example 2, goes on to the save.
            If UserAccessLevel = 1 Or UserAccessLevel = 0 Then
                If UserAccessLevel = 0 Then
                    MsgBox("Please login to access the selected resource.", MsgBoxStyle.Exclamation)
                Else
                    MsgBox("You don't have permission to access the selected resource.", MsgBoxStyle.Exclamation)
                End If

                Exit Sub

            End If

            ' Checks only whether the machine has a network. The SQL server's reachability is
            ' tested later, when the connection opens.
            If My.Computer.Network.IsAvailable = False Then
                MsgBox("Please check your network connection.", MsgBoxStyle.Exclamation)
                Exit Sub
            End If


            ' Exactly one of the three actions must be chosen. With none checked, nothing is read
            ' or written.
            If rbAddNewEquipment.IsChecked = False And rbUpdateEquipment.IsChecked = False And rbDeleteEquipment.IsChecked = False Then

                MsgBox("Please select Add New, Update or Delete.", MsgBoxStyle.Information)
                Exit Sub

            End If

            ' The row limit applies only to adds; updates and deletes are never counted.
            If rbAddNewEquipment.IsChecked = True Then

                ' The limit is enforced only when RegKeyUser differs from RegKey; when the two are
                ' equal, adds are unlimited.
                If Not (RegKeyUser = RegKey) Then

                    Using conn = New SqlConnection(Settings1.SQLDataPath)

                        Using command As New SqlCommand("Select * from EquipmentList")
                            Using adapter As New SqlDataAdapter()
                                command.Connection = conn
                                adapter.SelectCommand = command
                                Using table As New DataTable
                                    ' Fill opens and closes the unopened connection by itself.
                                    ' Every column of every row is fetched, only to count the
                                    ' rows.
                                    adapter.Fill(table)
                                    ' The count covers all rows, not distinct numbers. With 9 rows
                                    ' the add goes ahead and makes 10; with 10 the next add stops
                                    ' here.
                                    If table.Rows.Count >= 10 Then
                                        MsgBox("You have reached the max amount of equipment items.")
                                        Exit Sub
                                    End If
                                End Using
                            End Using
                        End Using

                    End Using

                End If

            End If


            ' ExecuteNonQuery

            Using conn = New SqlConnection(Settings1.SQLDataPath)

                ' Opened explicitly because ExecuteNonQuery needs an open connection. The same
                ' connection then serves the refresh query below.
                conn.Open()

                Dim sqlQuery As String = ""

                ' The INSERT names 22 columns, and each one gets a matching parameter further
                ' down. ID is not among them.
                If rbAddNewEquipment.IsChecked = True Then

                    sqlQuery = "INSERT INTO EquipmentList (EquipmentNumber, Description, Groups, Category, Type, Status, Manufacturer, Model, Year, Serial_VIN_Number, Fuel, License, Purchase_Date, Bill_Rate, Equipment_Service_Miles, Trans_Service_Miles, Service_Days, Date, Current_Miles, Last_Service_Miles, Last_Trans_Service_Miles, Last_Service_Date)" &
    "VALUES (@EquipmentNumber,@Description,@Groups,@Category,@Type,@Status,@Manufacturer,@Model,@Year,@Serial_VIN_Number,@Fuel,@License,@Purchase_Date,@Bill_Rate,@Equipment_Service_Miles,@Trans_Service_Miles,@Service_Days,@Date,@Current_Miles,@Last_Service_Miles,@Last_Trans_Service_Miles,@Last_Service_Date)"

                End If

                ' The WHERE clause reuses the same @EquipmentNumber value that is written. A row
                ' is found only when the number box still holds that row's current number and
                ' lbID1 holds its ID.
                If rbUpdateEquipment.IsChecked = True Then

                    sqlQuery = "UPDATE EquipmentList SET EquipmentNumber = @EquipmentNumber,
                                                   Description = @Description,
                                                   Groups = @Groups,
                                                   Category = @Category,
                                                   Type = @Type,
                                                   Status = @Status,
                                                   Manufacturer = @Manufacturer,
                                                   Model = @Model,
                                                   Year = @Year,
                                                   Serial_VIN_Number = @Serial_VIN_Number,
                                                   Fuel = @Fuel,
                                                   License = @License,
                                                   Purchase_Date = @Purchase_Date,
                                                   Bill_Rate = @Bill_Rate,
                                                   Equipment_Service_Miles = @Equipment_Service_Miles,
                                                   Trans_Service_Miles = @Trans_Service_Miles,
                                                   Service_Days = @Service_Days,
                                                   Current_Miles = @Current_Miles,
                                                   Last_Service_Miles = @Last_Service_Miles,
                                                   Last_Trans_Service_Miles = @Last_Trans_Service_Miles,
                                                   Last_Service_Date = @Last_Service_Date,
                                                   Date = @Date
                                                   where EquipmentNumber = @EquipmentNumber and ID = @ID"

                End If

                ' Insert and update share one parameter list. Only @ID is added conditionally.
                If rbAddNewEquipment.IsChecked = True Or rbUpdateEquipment.IsChecked = True Then

                    Using newCommand = New SqlCommand(sqlQuery, conn)

                        ' CInt throws on empty or non-numeric text. The outer Catch then shows the
                        ' error, and nothing is written.
                        newCommand.Parameters.Add(New SqlParameter("@EquipmentNumber", SqlDbType.Int)).Value = CInt(tbEQ_Number.Text)
                        newCommand.Parameters.Add(New SqlParameter("@Description", SqlDbType.VarChar)).Value = tbDescription.Text
                        ' The combos bind SelectedValuePath to Name, so the stored value is the
                        ' chosen name string.
                        newCommand.Parameters.Add(New SqlParameter("@Groups", SqlDbType.VarChar)).Value = cbGroup.SelectedValue
                        newCommand.Parameters.Add(New SqlParameter("@Category", SqlDbType.VarChar)).Value = cbCategory.SelectedValue
                        newCommand.Parameters.Add(New SqlParameter("@Type", SqlDbType.VarChar)).Value = cbType.SelectedValue
                        newCommand.Parameters.Add(New SqlParameter("@Status", SqlDbType.VarChar)).Value = cbStatus.SelectedValue
                        newCommand.Parameters.Add(New SqlParameter("@Manufacturer", SqlDbType.VarChar)).Value = tbManufacturer.Text
                        newCommand.Parameters.Add(New SqlParameter("@Model", SqlDbType.VarChar)).Value = tbModel.Text

                        ' An empty year is stored as 0. Otherwise the text is assigned as is and
                        ' converted to Int by the provider when the command runs.
                        If tbYear.Text = "" Then
                            newCommand.Parameters.Add(New SqlParameter("@Year", SqlDbType.Int)).Value = 0
                        Else
                            newCommand.Parameters.Add(New SqlParameter("@Year", SqlDbType.Int)).Value = tbYear.Text
                        End If

                        newCommand.Parameters.Add(New SqlParameter("@Serial_VIN_Number", SqlDbType.VarChar)).Value = tbSerial_VIN.Text
                        newCommand.Parameters.Add(New SqlParameter("@Fuel", SqlDbType.VarChar)).Value = cbFuel.SelectedValue
                        newCommand.Parameters.Add(New SqlParameter("@License", SqlDbType.VarChar)).Value = tbLicense.Text
                        ' DateTime.Date drops the time of day, matching the SQL Date type.
                        newCommand.Parameters.Add(New SqlParameter("@Purchase_Date", SqlDbType.Date)).Value = tbPurchaseDate.DateTime.Date
                        ' Bill_Rate is sent as text, not as a number, so no conversion or rounding
                        ' happens here.
                        newCommand.Parameters.Add(New SqlParameter("@Bill_Rate", SqlDbType.VarChar)).Value = tbBillRate.Text

                        ' Each mileage and day field follows the same rule: empty text becomes 0,
                        ' anything else goes through CInt. "12.5" becomes 12 by CInt's banker's
                        ' rounding, and "12a" throws.
                        If tbEQ_Service_Miles.Text = "" Then
                            newCommand.Parameters.Add(New SqlParameter("@Equipment_Service_Miles", SqlDbType.Int)).Value = 0
                        Else
                            newCommand.Parameters.Add(New SqlParameter("@Equipment_Service_Miles", SqlDbType.Int)).Value = CInt(tbEQ_Service_Miles.Text)
                        End If

                        If tbTrans_Service_Miles.Text = "" Then
                            newCommand.Parameters.Add(New SqlParameter("@Trans_Service_Miles", SqlDbType.Int)).Value = 0
                        Else
                            newCommand.Parameters.Add(New SqlParameter("@Trans_Service_Miles", SqlDbType.Int)).Value = CInt(tbTrans_Service_Miles.Text)
                        End If

                        If tbService_Days.Text = "" Then
                            newCommand.Parameters.Add(New SqlParameter("@Service_Days", SqlDbType.Int)).Value = 0
                        Else
                            newCommand.Parameters.Add(New SqlParameter("@Service_Days", SqlDbType.Int)).Value = CInt(tbService_Days.Text)
                        End If

                        If tbCurrentMiles.Text = "" Then
                            newCommand.Parameters.Add(New SqlParameter("@Current_Miles", SqlDbType.Int)).Value = 0
                        Else
                            newCommand.Parameters.Add(New SqlParameter("@Current_Miles", SqlDbType.Int)).Value = CInt(tbCurrentMiles.Text)
                        End If

                        If tbLast_Service_Miles.Text = "" Then
                            newCommand.Parameters.Add(New SqlParameter("@Last_Service_Miles", SqlDbType.Int)).Value = 0
                        Else
                            newCommand.Parameters.Add(New SqlParameter("@Last_Service_Miles", SqlDbType.Int)).Value = CInt(tbLast_Service_Miles.Text)
                        End If

                        If tbLast_Trans_Service_Miles.Text = "" Then
                            newCommand.Parameters.Add(New SqlParameter("@Last_Trans_Service_Miles", SqlDbType.Int)).Value = 0
                        Else
                            newCommand.Parameters.Add(New SqlParameter("@Last_Trans_Service_Miles", SqlDbType.Int)).Value = CInt(tbLast_Trans_Service_Miles.Text)
                        End If

                        newCommand.Parameters.Add(New SqlParameter("@Last_Service_Date", SqlDbType.Date)).Value = tbLast_Service_Date.DateTime.Date
                        ' @Date is always today's date, so an update also overwrites the stored
                        ' Date with the day of the save.
                        newCommand.Parameters.Add(New SqlParameter("@Date", SqlDbType.Date)).Value = Now.Date

                        ' Only the UPDATE text contains @ID. Adding it for an insert would be an
                        ' unused parameter.
                        If rbUpdateEquipment.IsChecked = True Then
                            newCommand.Parameters.Add(New SqlParameter("@ID", SqlDbType.Int)).Value = lbID1.Content
                        End If

                        ' An update whose number and ID match no row writes nothing. The form then
                        ' keeps its values instead of being cleared as if they were saved.
                        If newCommand.ExecuteNonQuery() = 0 Then
                            MsgBox("No equipment item matches this number and ID. Nothing was saved.", MsgBoxStyle.Exclamation)
                            Exit Sub
                        End If

                    End Using

                End If

                ' Delete reuses the open connection and needs the same number and ID match as an
                ' update.
                If rbDeleteEquipment.IsChecked = True Then

                    sqlQuery = "Delete From EquipmentList where EquipmentNumber = @EquipmentNumber and ID = @ID"

                    Using newCommand = New SqlCommand(sqlQuery, conn)
                        ' Unlike the insert and update path, the number text is passed without
                        ' CInt. The provider converts it when the command runs.
                        newCommand.Parameters.Add(New SqlParameter("@EquipmentNumber", SqlDbType.Int)).Value = tbEQ_Number.Text
                        newCommand.Parameters.Add(New SqlParameter("@ID", SqlDbType.Int)).Value = lbID1.Content
                        ' With zero rows removed, the method exits before the refresh and the
                        ' clearing, so the form keeps its values.
                        If newCommand.ExecuteNonQuery() = 0 Then
                            MsgBox("No equipment item matches this number and ID. Nothing was deleted.", MsgBoxStyle.Exclamation)
                            Exit Sub
                        End If
                    End Using

                End If


                ' Refresh Selected and Cleanup Stuff.

                Using lfCommand = New SqlCommand("Select DISTINCT EquipmentNumber from EquipmentList order by EquipmentNumber")
                    ' Rebinds the number list on the still-open connection. A newly added number
                    ' appears, and a number whose last row was deleted drops out.
                    Using lfAdapter = New SqlDataAdapter()
                        lfCommand.Connection = conn
                        lfAdapter.SelectCommand = lfCommand
                        Using lfTable = New DataTable
                            lfAdapter.Fill(lfTable)
                            cbEQ_List.ItemsSource = lfTable.DefaultView
                            cbEQ_List.DisplayMemberPath = "EquipmentNumber"
                            cbEQ_List.SelectedValuePath = "EquipmentNumber"
                        End Using
                    End Using
                End Using

            End Using


            ' Resets the form for the next entry. The number box gets "0", fully selected, so
            ' typing replaces it.
            tbEQ_Number.Text = "0"
            tbEQ_Number.SelectAll()
            tbEQ_Number.Focus()
            tbDescription.Text = ""
            tbManufacturer.Text = ""
            tbModel.Text = ""
            tbYear.Text = ""
            tbSerial_VIN.Text = ""
            tbLicense.Text = ""
            ' Both date editors end up empty here, whereas opening the form from the menu sets
            ' them to today.
            tbPurchaseDate.EditValue = Nothing
            tbBillRate.Text = ""
            ' The mileage and day boxes are reset to "0" rather than empty. Either value is saved
            ' as 0 by the rules above.
            tbEQ_Service_Miles.Text = "0"
            tbTrans_Service_Miles.Text = "0"
            tbService_Days.Text = "0"
            tbCurrentMiles.Text = "0"
            tbLast_Service_Miles.Text = "0"
            tbLast_Trans_Service_Miles.Text = "0"
            tbLast_Service_Date.EditValue = Nothing
            ' Setting index -1 raises cbEQ_List.SelectionChanged, which returns at once on -1, so
            ' no query runs.
            cbEQ_List.SelectedIndex = -1
            cbGroup.SelectedIndex = -1
            cbType.SelectedIndex = -1
            cbStatus.SelectedIndex = -1
            cbCategory.SelectedIndex = -1
            cbFuel.SelectedIndex = -1
            cbEQID1_List.SelectedIndex = -1
            ' All three actions are unchecked, so the next save must pass the radio check again
            ' with a fresh choice.
            rbAddNewEquipment.IsChecked = False
            rbUpdateEquipment.IsChecked = False
            rbDeleteEquipment.IsChecked = False

        Catch ex As Exception
            ' Any failure lands here, whether a conversion, a connection or a SQL error, and its
            ' full text is shown. The fields are then left as they were.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

#End Region

#Region "Show Equipment Form Stuff"

    ''' <summary>
    ''' The dates are set after ShowEquipmentForm, so each opening from the menu starts both pickers
    ''' on today's date.
    ''' </summary>
    Private Sub biEquipmentList_ItemClick(sender As Object, e As ItemClickEventArgs)

        ShowEquipmentForm()
        tbLast_Service_Date.EditValue = Now.Date
        tbPurchaseDate.EditValue = Now.Date

    End Sub

    ''' <summary>
    ''' Loads six lookup lists through one unopened connection; each Fill opens and closes it. Any
    ''' failing query skips the remaining lists and the show step, and the error is reported
    ''' instead.
    ''' </summary>
    Private Sub ShowEquipmentForm()

        Try

            Using conn = New SqlConnection(Settings1.SQLDataPath)

                ' Only distinct numbers are listed, because one equipment number can have several
                ' rows told apart by ID.
                Using command As New SqlCommand("Select DISTINCT EquipmentNumber from EquipmentList order by EquipmentNumber")
                    Using adapter As New SqlDataAdapter()
                        command.Connection = conn
                        adapter.SelectCommand = command
                        Using table As New DataTable
                            adapter.Fill(table)
                            cbEQ_List.ItemsSource = table.DefaultView
                            cbEQ_List.DisplayMemberPath = "EquipmentNumber"
                            cbEQ_List.SelectedValuePath = "EquipmentNumber"
                        End Using
                    End Using
                End Using

                ' Groups, Types and Fuel list only rows with Status=1. EquipmentStatus and
                ' Category list every row.
                Using command As New SqlCommand("Select Name from Groups where Status=1 order by Name")
                    Using adapter As New SqlDataAdapter()
                        command.Connection = conn
                        adapter.SelectCommand = command
                        Using table As New DataTable
                            adapter.Fill(table)
                            cbGroup.ItemsSource = table.DefaultView
                            cbGroup.DisplayMemberPath = "Name"
                            ' Display and value paths are both Name, so the save writes the
                            ' visible name.
                            cbGroup.SelectedValuePath = "Name"
                        End Using
                    End Using
                End Using

                Using command As New SqlCommand("Select Name from Types where Status=1 order by Name")
                    Using adapter As New SqlDataAdapter()
                        command.Connection = conn
                        adapter.SelectCommand = command
                        Using table As New DataTable
                            adapter.Fill(table)
                            cbType.ItemsSource = table.DefaultView
                            cbType.DisplayMemberPath = "Name"
                            cbType.SelectedValuePath = "Name"
                        End Using
                    End Using
                End Using

                Using command As New SqlCommand("Select Name from EquipmentStatus order by Name")
                    Using adapter As New SqlDataAdapter()
                        command.Connection = conn
                        adapter.SelectCommand = command
                        Using table As New DataTable
                            adapter.Fill(table)
                            cbStatus.ItemsSource = table.DefaultView
                            cbStatus.DisplayMemberPath = "Name"
                            cbStatus.SelectedValuePath = "Name"
                        End Using
                    End Using
                End Using

                Using command As New SqlCommand("Select Name from Category order by Name")
                    Using adapter As New SqlDataAdapter()
                        command.Connection = conn
                        adapter.SelectCommand = command
                        Using table As New DataTable
                            adapter.Fill(table)
                            cbCategory.ItemsSource = table.DefaultView
                            cbCategory.DisplayMemberPath = "Name"
                            cbCategory.SelectedValuePath = "Name"
                        End Using
                    End Using
                End Using

                Using command As New SqlCommand("Select Name from Fuel where Status=1 order by Name")
                    Using adapter As New SqlDataAdapter()
                        command.Connection = conn
                        adapter.SelectCommand = command
                        Using table As New DataTable
                            adapter.Fill(table)
                            cbFuel.ItemsSource = table.DefaultView
                            cbFuel.DisplayMemberPath = "Name"
                            cbFuel.SelectedValuePath = "Name"
                        End Using
                    End Using
                End Using

            End Using

            ' Hide_Reset_Stuff runs before the group box is made visible, and only after all lists
            ' have loaded.
            Hide_Reset_Stuff()
            gbEquipmentList.Visibility = Visibility.Visible

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Fills cbEQID1_List with every row sharing the chosen equipment number, displaying Category
    ''' and carrying ID as the value.
    ''' </summary>
    Private Sub cbEQ_List_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles cbEQ_List.SelectionChanged

        Try

            ' -1 occurs after the save clears the selection; there is then no number to look up.
            If cbEQ_List.SelectedIndex = -1 Then
                Exit Sub
            End If

            Using conn = New SqlConnection(Settings1.SQLDataPath)

                Using command As New SqlCommand("Select ID,Category from EquipmentList where EquipmentNumber = @EquipmentNumber order by ID")
                    ' SelectedValue is the EquipmentNumber from the bound view. Its text form is
                    ' converted back to Int by the provider.
                    command.Parameters.Add(New SqlParameter("@EquipmentNumber", SqlDbType.Int)).Value = cbEQ_List.SelectedValue.ToString
                    Using adapter As New SqlDataAdapter()
                        command.Connection = conn
                        adapter.SelectCommand = command
                        Using table As New DataTable
                            adapter.Fill(table)
                            cbEQID1_List.ItemsSource = table.DefaultView
                            cbEQID1_List.DisplayMemberPath = "Category"
                            cbEQID1_List.SelectedValuePath = "ID"
                        End Using
                    End Using
                End Using

            End Using

            ' Exactly one match is selected automatically. With two or more the user must choose;
            ' for example, number 12 with rows ID 5 and ID 9 gives two entries and no selection.
            ' With none the combo stays empty.
            If cbEQID1_List.Items.Count = 1 Then
                cbEQID1_List.SelectedIndex = 0
            End If

        Catch ex As Exception
            ' A failed lookup leaves cbEQID1_List as it was before and reports the error.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub


#End Region


End Class

End Namespace
