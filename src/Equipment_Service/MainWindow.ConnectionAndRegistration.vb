Imports System.Data.SqlClient
Imports System.Windows
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.DocumentViewer
Imports DevExpress.Xpf.Printing
Imports DevExpress.XtraPrinting
Imports System.IO
Imports System.Management
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Equipment_Service
Partial Public Class MainWindow
    Inherits DevExpress.Xpf.Core.ThemedWindow

    ''' <summary>
    ''' Prompts for connection settings when no path is stored, then opens the database and runs the
    ''' version check. The explicit Open makes an unreachable server throw at once, so control goes
    ''' to the handler below.
    ''' </summary>
    Private Sub CheckForSQL()
        Try
            If Settings1.SQLDataPath = "" Then SaveSQLConnection()
            Using SQLConnection = New SqlConnection(Settings1.SQLDataPath)
                SQLConnection.Open()
                Using cmd = New SqlCommand("Select * from DataBaseVersion")
                    Using da = New SqlDataAdapter()
                        cmd.Connection = SQLConnection
                        da.SelectCommand = cmd
                        Using dt = New DataTable()
                            da.Fill(dt)
                            For Each dr As DataRow In dt.Rows
                                ' Upgrades only a database still at version 1 when the app expects
                                ' a higher one. For example, an expected version of 2 and a stored
                                ' 1 run the upgrade, while a stored 2 leaves the database as it
                                ' is.
                                If Settings1.SQL_DatabaseVersion > CInt(dr("Version")) AndAlso CInt(dr("Version")) = 1 Then
                                    Update_SQL_To_Version_2()
                                End If
                            Next
                        End Using
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' Answering Yes shows the settings dialog and checks again, so the prompt repeats
            ' until a connection succeeds. Answering No ends the application.
            If MessageBox.Show($"The SQL Database could not be found.{vbNewLine}{vbNewLine}Would you like to change your SQL connection settings?", "SQL Database", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                SaveSQLConnection()
                CheckForSQL()
            Else
                End
            End If
        End Try
    End Sub

    ''' <summary>
    ''' If the dialog is cancelled, the stored path is left unchanged.
    ''' </summary>
    Private Sub SaveSQLConnection()
        Try
            Dim NewSQLConnection = New SQL_Connection
            ' This gives the dialog the same theme as the main window.
            ThemeManager.SetThemeName(NewSQLConnection, My.Settings.Theme)
            NewSQLConnection.tbDataSource.Focus()
            If NewSQLConnection.ShowDialog = True Then
                ' Only the server, user and password come from the dialog. The catalog is fixed,
                ' and DBMSSOCN selects the TCP/IP network library.
                Dim Builder As New SqlConnectionStringBuilder With {.DataSource = NewSQLConnection.tbDataSource.Text, .NetworkLibrary = "DBMSSOCN",
                    .InitialCatalog = "EquipmentService", .UserID = NewSQLConnection.tbUserID.Text, .Password = NewSQLConnection.tbPassword.Password}
                ' The connection string is written to the file encrypted. The settings value below
                ' holds the plain string for the current session.
                Using TextWriter As New StreamWriter(IO.Path.Combine(HSCommonApplicationDataPath, SQLConnectionFile))
                    TextWriter.Write(TripleDESEncrypt(Builder.ConnectionString, EncryptKey))
                End Using
                Settings1.SQLDataPath = Builder.ConnectionString
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub Update_SQL_To_Version_2()
        Try
            Using SQLConnection = New SqlConnection(Settings1.SQLDataPath)
                SQLConnection.Open()

                ' The version update comes last, so the stored version changes only after the
                ' table is created and its first row is inserted.
                Dim CreateEmployees = "Create Table Employees(ID int IDENTITY(1, 1) PRIMARY KEY,Employee_Name Varchar(100),JobTitle Varchar(100))"
                Using cmd = New SqlCommand(CreateEmployees, SQLConnection)
                    cmd.ExecuteNonQuery()
                End Using

                Dim InsertEmployee = "INSERT INTO Employees (Employee_Name, JobTitle)VALUES (@Employee_Name,@JobTitle)"
                Using cmd = New SqlCommand(InsertEmployee, SQLConnection)
                    cmd.Parameters.Add(New SqlParameter("@Employee_Name", SqlDbType.VarChar)).Value = "Employee 1"
                    cmd.Parameters.Add(New SqlParameter("@JobTitle", SqlDbType.VarChar)).Value = "Service Technician"
                    cmd.ExecuteNonQuery()
                End Using

                Dim UpdateVersion = "UPDATE DataBaseVersion SET Version = @Version"
                Using cmd = New SqlCommand(UpdateVersion, SQLConnection)
                    cmd.Parameters.Add(New SqlParameter("@Version", SqlDbType.Int)).Value = 2
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


    '   ENCRYPTION ROUTINE FOR RECORDING DATA AND DECRYPTION FOR READING DATA WHICH IS PREVIOUSLY ENCRYPTED
    Public Function TripleDESEncrypt(value As String, key As String, Optional alghashname As String = "MD5", Optional algname As String = "RC2") As String
        ' The IV and salt are fixed in both this routine and TripleDESDecrypt. A value decrypts
        ' only with the same key and the same hash and algorithm arguments. On any failure the
        ' message is shown and "0" is returned instead of a result.
        Try
            Dim tdes As New TripleDESCryptoServiceProvider
            ' init vector
            tdes.IV = New Byte(7) {}
            Dim pdb As New PasswordDeriveBytes(key, New Byte(-1) {})
            ' This derives a 128-bit key from the key string with the named algorithm and hash.
            tdes.Key = pdb.CryptDeriveKey(algname, alghashname, 128, New Byte(7) {})
            Dim ms = New MemoryStream(value.Length * 2 - 1)
            Dim encStream = New CryptoStream(ms, tdes.CreateEncryptor(), CryptoStreamMode.Write)
            Dim plainBytes As Byte() = Encoding.UTF8.GetBytes(value)
            encStream.Write(plainBytes, 0, plainBytes.Length)
            ' FlushFinalBlock writes the padded last block. Without it, the stream would lack that
            ' block when its length is read.
            encStream.FlushFinalBlock()
            ' The buffer is sized to the ciphertext. The stream is rewound to position 0 so the
            ' bytes can be read back.
            Dim encryptedBytes(CInt(ms.Length - 1)) As Byte
            ms.Position = 0
            ms.Read(encryptedBytes, 0, CInt(ms.Length))
            ' The stream is closed only after the read, because closing the CryptoStream also
            ' closes the memory stream.
            encStream.Close()
            Return Convert.ToBase64String(encryptedBytes)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return "0"
        End Try
    End Function 'TripleDESEncrypt

    ''' <summary>
    ''' Reverses TripleDESEncrypt: the text is Base64-decoded, passed through the decryptor into
    ''' memory, read back and turned into UTF-8 text.
    ''' </summary>
    Public Function TripleDESDecrypt(value As String, key As String, Optional alghashname As String = "MD5", Optional algname As String = "RC2") As String
        Try
            Dim tdes As New TripleDESCryptoServiceProvider
            ' init vector 
            tdes.IV = New Byte(7) {}
            Dim pdb As New PasswordDeriveBytes(key, New Byte(-1) {})
            '  set tdes key
            tdes.Key = pdb.CryptDeriveKey(algname, alghashname, 128, New Byte(7) {})
            ' this is string we finally decrypt
            Dim encryptedBytes As Byte() = Convert.FromBase64String(value)
            Dim ms = New MemoryStream(value.Length)
            ' init decrypt stream, it uses memory stream to get bytes
            Dim decStream = New CryptoStream(ms, tdes.CreateDecryptor(), CryptoStreamMode.Write)
            ' copy encrypted bytes to underlying stream
            decStream.Write(encryptedBytes, 0, encryptedBytes.Length)
            ' A wrong key or damaged input usually fails here on padding, and "0" is returned.
            decStream.FlushFinalBlock()
            ' finally init stream we read decrypted value from
            Dim plainBytes(CInt(ms.Length - 1)) As Byte
            ms.Position = 0
            ms.Read(plainBytes, 0, CInt(ms.Length))
            decStream.Close()
            Return Encoding.UTF8.GetString(plainBytes)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return "0"
        End Try
    End Function 'TripleDESDecrypt

    Private Sub biRegister_ItemClick(sender As Object, e As ItemClickEventArgs)
        Try
            Dim NewActivation = New Activate
            NewActivation.tbKey.Focus()
            If NewActivation.ShowDialog = True Then
                ' The key counts as valid only when the processor ID, typed key and motherboard
                ' ID, joined in that order, equal RegKey.
                If ProcessorID & NewActivation.tbKey.Text & MotherBoardID = RegKey Then
                    ' Once RegKeyUser equals RegKey, the service-log save handler no longer
                    ' applies its 3000-row limit.
                    RegKeyUser = ProcessorID & NewActivation.tbKey.Text & MotherBoardID
                    Me.Title = "Equipment Service"
                    ' The key is stored encrypted, so it can be read again through
                    ' TripleDESDecrypt.
                    Using TextWriter As StreamWriter = New StreamWriter(IO.Path.Combine(HSCommonApplicationDataPath, Convert.ToString(RegFile)))
                        TextWriter.Write(TripleDESEncrypt(RegKey, EncryptKey))
                    End Using
                    MsgBox("Activation Completed.", MsgBoxStyle.Information)
                Else
                    MsgBox("Invalid Key.", MsgBoxStyle.Information)
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Public Shared Function GetProcessorId() As String
        Try
            Dim str As String = ""
            ' This is a WMI query. With several processors the last one's ID wins, and with none
            ' or on any error the result is an empty string.
            Dim query As New SelectQuery("Win32_processor")
            Dim search As New ManagementObjectSearcher(query)
            For Each info As ManagementObject In search.Get()
                str = info("processorId").ToString
            Next

            Return str
        Catch
            Return ""
        End Try
    End Function

    Public Shared Function GetMotherBoardID() As String
        Try
            Dim str As String = ""
            Dim query As New SelectQuery("Win32_BaseBoard")
            Dim search As New ManagementObjectSearcher(query)

            ' As for the processor, the last board's serial number wins, and an empty string means
            ' none was found.
            For Each info As ManagementObject In search.Get()
                str = info("SerialNumber").ToString
            Next
            Return str
        Catch
            Return ""
        End Try
    End Function

    Private Sub tbEQ_Number_TextChanged(sender As Object, e As Controls.TextChangedEventArgs) Handles tbEQ_Number.TextChanged
        ' Only digits and spaces are allowed. Any other character clears the whole field, so
        ' typing "12a" leaves it empty. Setting Text again re-enters this handler, which passes
        ' because the text is then empty.
        If Not Regex.IsMatch(tbEQ_Number.Text, "^[0-9 ]+$") AndAlso tbEQ_Number.Text.Length > 0 Then
            MsgBox("You can only type number in this field.", MsgBoxStyle.OkOnly)
            tbEQ_Number.Text = Nothing
        End If
    End Sub

    Private Sub biAbout_ItemClick(sender As Object, e As ItemClickEventArgs)
        Dim ab = New About
        ab.lbVersion.Content = My.Application.Info.Version.ToString
        ' The About window is shown without blocking and stays above other windows.
        ab.Topmost = True
        ab.Show()
    End Sub

    Private Sub biHelp_ItemClick(sender As Object, e As ItemClickEventArgs)
        ' This opens the support page in the default browser.
        Process.Start("https://www.support.example/contact.php")
    End Sub

    Private Sub BarEditItem_EditValueChanged(sender As Object, e As RoutedEventArgs)
        ' Each failing line is skipped. With no value selected, the ToString calls throw, so the
        ' saved theme stays as it was.
        On Error Resume Next
        Dim x As Object = cbThemeSelect.EditValue
        My.Settings.Theme = x.ToString
        My.Settings.Save()
        ' The theme is set for the whole application and then reapplied to this window.
        ApplicationThemeHelper.ApplicationThemeName = x.ToString
        ThemeManager.SetThemeName(Me, My.Settings.Theme)
    End Sub
End Class
End Namespace
