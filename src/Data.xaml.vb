' Loads the rows returned by CmdString1 and CmdParameters into the DG2 grid, lets the user edit
' them and write the changes back, exports the grid to a file, or shows a print preview.
' FillDataGrid rebuilds the command, adapter and table on each call, and saving goes through the
' adapter from the most recent fill. The export starts on a background thread, but that thread
' hands the work straight back to the UI thread. Closing the window clears and disposes the table
' and adapter and detaches them from the grid.
Imports System
Imports System.Windows
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports System.Threading
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Editors.Themes
Imports DevExpress.Xpf.Printing
Imports DevExpress.Xpf.Ribbon
Imports DevExpress.Xpf.Core.Native
Imports DevExpress.Xpf.Core.ThemeKeys
Imports DevExpress.Xpf.DXBinding
Imports System.Data
Imports System.Data.Common
Imports DevExpress.Xpf.Charts
Imports Microsoft.Win32
Imports DevExpress.Xpf.LayoutControl
Imports DevExpress.Xpf.Grid
Imports DevExpress.Export
Partial Public Class Data
    Inherits ThemedWindow

    Public TableName As String = "EquipmentList"
    Dim myConnection As New SqlConnection(Settings1.SQLDataPath)
    Public CmdString1 As String = "SELECT * FROM EquipmentList order by EquipmentNumber"
    ''' <summary>The values of the parameters that CmdString1 names.</summary>
    Public CmdParameters As SqlParameter() = {}
    ''' <summary>
    ''' These first instances are replaced by FillDataGrid; they are still used if the window saves
    ''' or closes without a fill, for example when the network was unavailable.
    ''' </summary>
    Dim myCmd As New SqlCommand(CmdString1, myConnection)
    Dim sda As New SqlDataAdapter(myCmd)
    Dim dt As New DataTable(TableName)

    Private Sub ThemedWindow_Loaded(sender As Object, e As RoutedEventArgs)

        ' When offline the window stays open with an empty grid.
        If My.Computer.Network.IsAvailable = False Then
            MsgBox("Please check your network connection.", vbExclamation)
            Exit Sub
        End If

        FillDataGrid()

    End Sub

    Private Sub ThemedWindow_Closing(sender As Object, e As CancelEventArgs)
        dt.Clear()
        dt.Dispose()
        sda.Dispose()
        DG2.ItemsSource = Nothing
    End Sub

    Sub FillDataGrid()

        Try
            myCmd = New SqlCommand(CmdString1, myConnection)
            myCmd.Parameters.AddRange(CmdParameters)
            sda = New SqlDataAdapter(myCmd)
            dt = New DataTable(TableName)
            dt.Clear()
            sda.Fill(dt)
            DG2.ItemsSource = Nothing
            DG2.ItemsSource = dt.DefaultView
            ' The column is hidden only in the grid; it stays in dt and in the rows that are
            ' written back.
            DG2.Columns("ID").Visible = False
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.ToString)
        End Try
    End Sub

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs) Handles btnSave.Click

        Try
            ' The builder generates the update, insert and delete statements from the adapter's
            ' SELECT, and Update applies each changed row.
            Dim scb As New SqlCommandBuilder(sda)
            sda.UpdateCommand = scb.GetUpdateCommand
            sda.Update(dt)
            myConnection.Close()
            Dim scb1 As New SqlCommandBuilder(sda)
            Dim changes As DataTable = dt.GetChanges()
            If changes IsNot Nothing Then
                sda.Update(changes)
            End If
            ' This line runs only if both updates finished without an exception, and it closes the
            ' window with a success result.
            DialogResult = True
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub

    Private Sub btnCSV_Click(sender As Object, e As RoutedEventArgs) Handles btnCSV.Click

        ' The thread only calls Dispatcher.Invoke, so the dialog and the export run on the UI
        ' thread while this thread waits.
        Dim exportThread As New Thread(New ThreadStart(AddressOf DispatchUpdate))
        exportThread.IsBackground = True
        exportThread.Start()

    End Sub

    Private Sub DispatchUpdate()

        Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Normal, New ThreadStart(AddressOf ExportData))

    End Sub

    Private Sub ExportData()
        Dim name As String


        Dim dialog As New SaveFileDialog With {.Filter = "CSV File|*.csv|Excel 2005 and up|*.xlsx|Excel 97-2003|*.xls|RTF File|*.rtf|HTML File|*.html|PDF File|*.pdf", .Title = "Export data to File"}


        Dim ret As Boolean? = dialog.ShowDialog()


        ' A cancelled dialog returns False or Nothing, and both skip the export.
        If ret Then
            name = dialog.FileName
            If dialog.FileName = "" Then Exit Sub
            ' FilterIndex starts at 1 and follows the filter pairs, so choosing "Excel 97-2003"
            ' gives 3 and runs ExportToXls.
            Select Case dialog.FilterIndex
                Case 1
                    DG2.View.ExportToCsv(name)
                Case 2
                    DG2.View.ExportToXlsx(name)
                Case 3
                    DG2.View.ExportToXls(name)
                Case 4
                    DG2.View.ExportToRtf(name)
                Case 5
                    DG2.View.ExportToHtml(name)
                Case 6
                    DG2.View.ExportToPdf(name)
            End Select
            MsgBox("Export Complete", vbInformation)
        End If

    End Sub

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        ' The preview window is owned by this window.
        DG2.View.ShowPrintPreview(Me)
    End Sub
End Class
