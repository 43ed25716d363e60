Imports DevExpress.Xpf.Core ' ApplicationThemeHelper.ApplicationThemeName Property
Imports DevExpress.Xpf.Grid 'GridColumn
Imports System.IO
Imports System.Data.SqlClient
Imports DevExpress.Xpf.LayoutControl
Imports System.Threading
Imports System.Windows
Imports System.Windows.Threading
Imports DevExpress.Xpf.Editors

Namespace Equipment_Service
Partial Public Class MainWindow
    Inherits ThemedWindow

#Region "Data Variables"
    Private ReadOnly SQLConnectionFile As String = "HSES_SQL.dat"

    Private ReadOnly HSCommonApplicationDataPath As String = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\HSES_Data"

    Private RegKeyUser As String = ""
    Private ReadOnly ProcessorID As String = GetProcessorId()
    Private ReadOnly MotherBoardID As String = GetMotherBoardID()
    Private ReadOnly RegKey As String = ProcessorID & "REGISTRATION-KEY-PLACEHOLDER" & MotherBoardID
    Private ReadOnly RegFile As String = "HSES.dat"
    Private ReadOnly EncryptKey As String = "ENCRYPTION-KEY-PLACEHOLDER"

    Public UserAccessLevel As Integer = 0
    Public HoldUserName As String = ""
    Public HoldUserName1 As String = ""
    Public HoldPassword As String = ""
    Private HoldFuelType As String = ""
    Private LastServiceHold As String = ""
    Private LastTransServiceHold As String = ""

    Friend WithEvents MainRibbon As DevExpress.Xpf.Ribbon.RibbonControl
    Friend WithEvents biLogin As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents rpg1 As DevExpress.Xpf.Ribbon.RibbonPageGroup
    Friend WithEvents biHome As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biAddService As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biEquipmentList As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biEquipmentListTable As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biServiceLogTable As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents rpg2 As DevExpress.Xpf.Ribbon.RibbonPageGroup
    Friend WithEvents biServiceReport As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biServiceLog As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biEquipmentReport As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biCurrentReadingReport As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biFuelLogReport As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biScheduling As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biHelp As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biAbout As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents rpg3 As DevExpress.Xpf.Ribbon.RibbonPageGroup
    Friend WithEvents biUsersTable As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biGroupTable As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biTypesTable As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biStatusTable As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biCategoryTable As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biFuelTable As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biDefaultNotesTable As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biEmployeesTable As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biSQLConnection As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biRegister As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents cbThemeSelect As DevExpress.Xpf.Bars.BarEditItem
    Friend WithEvents cbThemeList As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents printItem As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents gbEquipmentList As DevExpress.Xpf.LayoutControl.GroupBox
    Friend WithEvents tbEQ_Number As System.Windows.Controls.TextBox
    Friend WithEvents tbDescription As System.Windows.Controls.TextBox
    Friend WithEvents tbManufacturer As System.Windows.Controls.TextBox
    Friend WithEvents tbModel As System.Windows.Controls.TextBox
    Friend WithEvents tbSerial_VIN As System.Windows.Controls.TextBox
    Friend WithEvents btnEquipmentSaveUpdate As System.Windows.Controls.Button
    Friend WithEvents rbAddNewEquipment As System.Windows.Controls.RadioButton
    Friend WithEvents rbUpdateEquipment As System.Windows.Controls.RadioButton
    Friend WithEvents cbEQ_List As System.Windows.Controls.ComboBox
    Friend WithEvents cbEQID1_List As System.Windows.Controls.ComboBox
    Friend WithEvents tbYear As System.Windows.Controls.TextBox
    Friend WithEvents cbGroup As System.Windows.Controls.ComboBox
    Friend WithEvents cbType As System.Windows.Controls.ComboBox
    Friend WithEvents cbStatus As System.Windows.Controls.ComboBox
    Friend WithEvents lbNextService As System.Windows.Controls.Label
    Friend WithEvents tbNextService1 As System.Windows.Controls.TextBlock
    Friend WithEvents tbNextTransService1 As System.Windows.Controls.TextBlock
    Friend WithEvents lb90Day As System.Windows.Controls.Label
    Friend WithEvents tbNext90Day As System.Windows.Controls.TextBlock
    Friend WithEvents btnViewServiceLogByNumber As System.Windows.Controls.Button
    Friend WithEvents lbID1 As System.Windows.Controls.Label
    Friend WithEvents tbLicense As System.Windows.Controls.TextBox
    Friend WithEvents tbBillRate As System.Windows.Controls.TextBox
    Friend WithEvents tbPurchaseDate As DevExpress.Xpf.Editors.DateEdit
    Friend WithEvents cbCategor As System.Windows.Controls.ComboBox
    Friend WithEvents cbFuel As System.Windows.Controls.ComboBox
    Friend WithEvents tbEQ_Service_Miles As System.Windows.Controls.TextBox
    Friend WithEvents tbTrans_Service_Miles As System.Windows.Controls.TextBox
    Friend WithEvents tbService_Days As System.Windows.Controls.TextBox
    Friend WithEvents tbCurrentMiles As System.Windows.Controls.TextBox
    Friend WithEvents tbLast_Trans_Service_Miles As System.Windows.Controls.TextBox
    Friend WithEvents tbLast_Service_Miles As System.Windows.Controls.TextBox
    Friend WithEvents tbLast_Service_Date As DevExpress.Xpf.Editors.DateEdit
    Friend WithEvents rbDeleteEquipment As System.Windows.Controls.RadioButton
    Friend WithEvents gbAddService As DevExpress.Xpf.LayoutControl.GroupBox
    Friend WithEvents lbID2 As System.Windows.Controls.Label
    Friend WithEvents cbEQ1_List As System.Windows.Controls.ComboBox
    Friend WithEvents cbEQID2_List As System.Windows.Controls.ComboBox
    Friend WithEvents tbASCurrentMiles As System.Windows.Controls.TextBox
    Friend WithEvents tbASLast_Trans_Service_Miles As System.Windows.Controls.TextBox
    Friend WithEvents tbASLast_Service_Miles As System.Windows.Controls.TextBox
    Friend WithEvents btnASSave As System.Windows.Controls.Button
    Friend WithEvents tbASNotes As System.Windows.Controls.TextBox
    Friend WithEvents tbASLast_Service_Date As DevExpress.Xpf.Editors.DateEdit
    Friend WithEvents tbCategoryServiceLog As System.Windows.Controls.TextBox
    Friend WithEvents cbInsertDefaultNote As System.Windows.Controls.ComboBox
    Friend WithEvents btnEditDefaultNotes As System.Windows.Controls.Button
    Friend WithEvents cbASLastService As System.Windows.Controls.CheckBox
    Friend WithEvents cbASLastTransService As System.Windows.Controls.CheckBox
    Friend WithEvents tbGroupsServiceLog As System.Windows.Controls.TextBox
    Friend WithEvents tbASFuel As System.Windows.Controls.TextBox
    Friend WithEvents tbASServiceHours As System.Windows.Controls.TextBox
    Friend WithEvents cbASServicedBy As System.Windows.Controls.ComboBox
    Friend WithEvents gbHome As DevExpress.Xpf.LayoutControl.GroupBox
    Friend WithEvents cbHomeSelect As System.Windows.Controls.ComboBox
    Friend WithEvents DG2 As DevExpress.Xpf.Grid.GridControl

    Public Sub New()
        InitializeComponent()
        ApplicationThemeHelper.ApplicationThemeName = My.Settings.Theme
        ThemeManager.SetThemeName(Me, My.Settings.Theme)
    End Sub
#End Region

#Region "Load Functions"
    Private Sub ThemedWindow_Loaded(sender As Object, e As RoutedEventArgs)
        Try
            If Not Directory.Exists(HSCommonApplicationDataPath) Then
                Directory.CreateDirectory(HSCommonApplicationDataPath)
            End If

            ' Check for registration file
            If File.Exists(System.IO.Path.Combine(HSCommonApplicationDataPath, Convert.ToString(RegFile))) Then
                Using sReader As StreamReader = New StreamReader(System.IO.Path.Combine(HSCommonApplicationDataPath, Convert.ToString(RegFile)))    'Read encrypted data from file on hard drive
                    RegKeyUser = TripleDESDecrypt(sReader.ReadToEnd, EncryptKey, "MD5", "RC2")
                End Using
            End If

            If RegKeyUser <> RegKey Then
                Me.Title = "HS Equipment Service (Unregistered Max Items = 10 + 3000 Service Logs)"
            End If

            If File.Exists(System.IO.Path.Combine(HSCommonApplicationDataPath, Convert.ToString(SQLConnectionFile))) Then
                Using sReader As StreamReader = New StreamReader(System.IO.Path.Combine(HSCommonApplicationDataPath, Convert.ToString(SQLConnectionFile)))     'Read encrypted data from file on hard drive
                    Settings1.SQLDataPath = TripleDESDecrypt(sReader.ReadToEnd, EncryptKey, "MD5", "RC2")
                End Using
            End If

            If My.Computer.Network.IsAvailable = False Then
                MsgBox("Please check your network connection.", MsgBoxStyle.Exclamation)
            End If

            CheckForSQL()

            Dim MainThread As Thread = New Thread(New ThreadStart(AddressOf TH_Login))
            MainThread.IsBackground = True
            MainThread.Start()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region


#Region "Login"
    Private Sub biLogin_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs)
        Login()
    End Sub

    Private Sub TH_Login()
        Dispatcher.Invoke(DispatcherPriority.Normal, New ThreadStart(AddressOf Login))
    End Sub

    Public Sub Login()
        Try
            Dim NewUser As New UserLogin
            ThemeManager.SetThemeName(NewUser, My.Settings.Theme)

            Using Connection1 As New SqlConnection(Settings1.SQLDataPath)
                Connection1.Open()
                If NewUser.ShowDialog() = True Then
                    If NewUser.tbUserName.Text = "" Then
                        MsgBox("Please enter your user name.", MsgBoxStyle.Information)
                        Exit Sub
                    ElseIf NewUser.tbPassword.Text = "" Then
                        MsgBox("Please enter your password.", MsgBoxStyle.Information)
                        Exit Sub
                    Else

                        Dim UserAccessLevelHold As Integer = 0

                        Dim command As SqlCommand
                        Dim Reader As SqlDataReader

                        command = New SqlCommand("Select * from Users where UserName=@UserName and Password=@Password", Connection1)
                        command.Parameters.AddWithValue("@UserName", NewUser.tbUserName.Text)
                        command.Parameters.AddWithValue("@Password", NewUser.tbPassword.Text)
                        Reader = command.ExecuteReader

                        While Reader.Read()

                            HoldUserName1 = Reader(1)
                            HoldUserName = Reader(2)
                            HoldPassword = Reader(3)
                            UserAccessLevelHold = Reader(4)

                        End While
                        Reader.Close()
                        command.Dispose()

                        If HoldUserName = NewUser.tbUserName.Text And HoldPassword = NewUser.tbPassword.Text Then
                            If UserAccessLevelHold = 1 Then
                                UserAccessLevel = 1
                            ElseIf UserAccessLevelHold = 2 Then
                                UserAccessLevel = 2
                            ElseIf UserAccessLevelHold = 3 Then
                                UserAccessLevel = 3
                            ElseIf UserAccessLevelHold = 4 Then
                                UserAccessLevel = 4
                            ElseIf UserAccessLevelHold = 5 Then
                                UserAccessLevel = 5
                            End If
                            If RegKeyUser <> RegKey Then
                                Me.Title = "HS Equipment Service (Unregistered Max Items = 10 + 3000 Service Logs)"
                            Else
                                Me.Title = "HS Equipment Service (Signed in as " & HoldUserName1 & " | Access level: " & UserAccessLevel & ")"
                            End If
                            EnableView()
                        Else
                            MsgBox("Invalid User Name/Password.", MsgBoxStyle.Information)
                            Login()
                        End If

                    End If
                End If
            End Using

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

#Region "View Enable"

    Private Sub EnableView()
        Try
            cbHomeSelect.SelectedIndex = My.Settings.HomeSelectAllOrPastDue
            rpg1.IsEnabled = True
            rpg2.IsEnabled = True
            rpg3.IsEnabled = True
            printItem.IsEnabled = True

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

End Class
End Namespace
