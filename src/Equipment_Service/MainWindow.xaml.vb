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
    ''' <summary>
    ''' Name of the file in the shared data folder that holds the encrypted SQL connection string,
    ''' which is read during load.
    ''' </summary>
    Private ReadOnly SQLConnectionFile As String = "HSES_SQL.dat"

    ''' <summary>
    ''' This folder sits under the machine-wide application data path, so every Windows user shares
    ''' it. Both data files are read from here, and Loaded creates the folder if it is missing.
    ''' </summary>
    Private ReadOnly HSCommonApplicationDataPath As String = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\HSES_Data"

    Private RegKeyUser As String = ""
    Private ReadOnly ProcessorID As String = GetProcessorId()
    Private ReadOnly MotherBoardID As String = GetMotherBoardID()
    ''' <summary>
    ''' The expected registration key is built from this machine's processor and motherboard
    ''' identifiers, so it differs between machines whose identifiers differ. Loaded and Login
    ''' compare the decrypted registration file against it.
    ''' </summary>
    Private ReadOnly RegKey As String = ProcessorID & "REGISTRATION-KEY-PLACEHOLDER" & MotherBoardID
    Private ReadOnly RegFile As String = "HSES.dat"
    Private ReadOnly EncryptKey As String = "ENCRYPTION-KEY-PLACEHOLDER"

    ''' <summary>
    ''' Login sets this to the stored level when the stored value is 1 through 5, and it stays 0
    ''' until then.
    ''' </summary>
    Public UserAccessLevel As Integer = 0
    Public HoldUserName As String = ""
    Public HoldUserName1 As String = ""
    Public HoldPassword As String = ""
    Private HoldFuelType As String = ""
    Private LastServiceHold As String = ""
    Private LastTransServiceHold As String = ""

    Public Sub New()
        InitializeComponent()
        ' The saved theme is applied as the application default and to this window, matching the
        ' theme Login sets on its dialog.
        ApplicationThemeHelper.ApplicationThemeName = My.Settings.Theme
        ThemeManager.SetThemeName(Me, My.Settings.Theme)
    End Sub
#End Region

#Region "Load Functions"
    ''' <summary>
    ''' The order matters: the connection string must be decrypted into Settings1.SQLDataPath before
    ''' Login opens its SqlConnection. Any exception in these steps is shown in a message box, and
    ''' the sign-in thread is then not started.
    ''' </summary>
    Private Sub ThemedWindow_Loaded(sender As Object, e As RoutedEventArgs)
        Try
            If Not Directory.Exists(HSCommonApplicationDataPath) Then
                Directory.CreateDirectory(HSCommonApplicationDataPath)
            End If

            ' Check for registration file
            If File.Exists(System.IO.Path.Combine(HSCommonApplicationDataPath, Convert.ToString(RegFile))) Then
                Using sReader As StreamReader = New StreamReader(System.IO.Path.Combine(HSCommonApplicationDataPath, Convert.ToString(RegFile)))    'Read encrypted data from file on hard drive
                    ' The whole file is decrypted as one string, and the result is compared with
                    ' RegKey below.
                    RegKeyUser = TripleDESDecrypt(sReader.ReadToEnd, EncryptKey, "MD5", "RC2")
                End Using
            End If

            If RegKeyUser <> RegKey Then
                Me.Title = "HS Equipment Service (Unregistered Max Items = 10 + 3000 Service Logs)"
            End If

            If File.Exists(System.IO.Path.Combine(HSCommonApplicationDataPath, SQLConnectionFile)) Then
                Using sReader As StreamReader = New StreamReader(System.IO.Path.Combine(HSCommonApplicationDataPath, SQLConnectionFile))     'Read encrypted data from file on hard drive
                    ' This replaces the connection string that Login uses. If the file is absent,
                    ' the existing setting value stays.
                    Settings1.SQLDataPath = TripleDESDecrypt(sReader.ReadToEnd, EncryptKey, "MD5", "RC2")
                End Using
            End If

            ' This only warns the user, and loading continues.
            If My.Computer.Network.IsAvailable = False Then
                MsgBox("Please check your network connection.", MsgBoxStyle.Exclamation)
            End If

            CheckForSQL()

            ' Login runs through a worker thread that immediately hands back to the UI thread, so
            ' the dialog opens after Loaded has returned rather than inside it. Because the thread
            ' is a background thread, it does not keep the process alive.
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
        ' Dispatcher.Invoke blocks this worker until Login finishes on the UI thread, which is the
        ' thread that owns the window and dialog controls.
        Dispatcher.Invoke(DispatcherPriority.Normal, New ThreadStart(AddressOf Login))
    End Sub

    Public Sub Login()
        Try
            Dim NewUser As New UserLogin
            ThemeManager.SetThemeName(NewUser, My.Settings.Theme)

            ' The connection is opened before the dialog is shown, so an unreachable database
            ' raises an exception that is caught below before the user sees the dialog.
            Using Connection1 As New SqlConnection(Settings1.SQLDataPath)
                Connection1.Open()
                ' ShowDialog returns a nullable Boolean, and only True continues. Cancelling, or
                ' leaving a field empty, ends without showing the dialog again.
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

                        ' Columns are read by position, so the Users table's column order matters.
                        ' Column 1 becomes the name shown in the title, 2 the user name, 3 the
                        ' password and 4 the access level.
                        command = New SqlCommand("Select * from Users where UserName=@UserName and Password=@Password", Connection1)
                        command.Parameters.AddWithValue("@UserName", NewUser.tbUserName.Text)
                        command.Parameters.AddWithValue("@Password", NewUser.tbPassword.Text)
                        Reader = command.ExecuteReader

                        ' If several rows match, the last row's values win. If no row matches, the
                        ' fields keep the values from any earlier sign-in and UserAccessLevelHold
                        ' stays 0.
                        While Reader.Read()

                            HoldUserName1 = Reader(1)
                            HoldUserName = Reader(2)
                            HoldPassword = Reader(3)
                            UserAccessLevelHold = Reader(4)

                        End While
                        Reader.Close()
                        command.Dispose()

                        If HoldUserName = NewUser.tbUserName.Text And HoldPassword = NewUser.tbPassword.Text Then
                            ' Only stored values 1 to 5 are copied. For example, a stored 3 gives
                            ' UserAccessLevel 3, while a stored 7 leaves the previous value (0 on
                            ' the first sign-in) and still continues to EnableView.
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
                            ' A registered copy shows the display name and level, for example "...
                            ' | Access level: 2)".
                            If RegKeyUser <> RegKey Then
                                Me.Title = "HS Equipment Service (Unregistered Max Items = 10 + 3000 Service Logs)"
                            Else
                                Me.Title = "HS Equipment Service (Signed in as " & HoldUserName1 & " | Access level: " & UserAccessLevel & ")"
                            End If
                            EnableView()
                        Else
                            MsgBox("Invalid User Name/Password.", MsgBoxStyle.Information)
                            ' Login calls itself again, reopening the dialog until a sign-in
                            ' succeeds or is abandoned. Each call opens its own connection.
                            Connection1.Close()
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
            ' The saved setting is used as an index, so it must be a valid index for this combo
            ' box.
            cbHomeSelect.SelectedIndex = My.Settings.HomeSelectAllOrPastDue
            ' In this code, EnableView runs only after a successful sign-in, so these ribbon
            ' groups and printing are switched on only at that point.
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
