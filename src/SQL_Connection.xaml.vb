' Builds a new EquipmentService database on a SQL Server that the user names in this window, and
' can drop that database again. Creation connects to the database given in the master field and
' issues CREATE DATABASE. It then points the same connection builder at the new catalog and
' creates every table in one batch. Finally it seeds lookup rows, three user accounts, the schema
' version and one employee. Deletion reads the shared SQLDataPath field instead of the window's
' fields, so that field must hold a connection string first. Creation errors end in a message box,
' while deletion errors are left to its caller.
Imports System.Data.SqlClient
Imports System.Windows

Public Class SQL_Connection

    ''' <summary>
    ''' Puts the cursor in the data source box so the user can type the server name as soon as the
    ''' window appears.
    ''' </summary>
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        tbDataSource.Focus()
    End Sub

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs) Handles btnSave.Click
        Try
            ' In WPF, setting DialogResult closes a window opened with ShowDialog and makes
            ' ShowDialog return True; on a window not shown modally it throws
            ' InvalidOperationException, which the Catch displays.
            Me.DialogResult = True
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub btnCreateDB_Click(sender As Object, e As RoutedEventArgs) Handles btnCreateDB.Click
        ' Creation runs on the UI thread, so the window does not respond until every statement
        ' below has finished or one has failed.
        CreateSQLDB()
    End Sub
    ''' <summary>
    ''' Nothing is wrapped in a transaction, so a failure after CREATE DATABASE leaves whatever
    ''' tables and rows were already written. Running it again then stops at the first statement,
    ''' because the database name already exists.
    ''' </summary>
    Public Sub CreateSQLDB()
        Try
            ' A blank server, user, password or master field ends the method at once, with no
            ' message and no connection attempt.
            If tbDataSource.Text = "" Or tbUserID.Text = "" Or tbPassword.Password = "" Or tbMasterDB.Text = "" Then
                Exit Sub
            End If

            '-- Master database connection
            Dim masterDatabase As String = tbMasterDB.Text
            ' The new database does not exist yet, so creation runs on the database named in the
            ' Master Database field. DBMSSOCN selects the TCP/IP network library. The builder
            ' quotes each field, so a semicolon or equals sign in one stays part of its value.
            Dim Builder As New SqlConnectionStringBuilder With {.DataSource = tbDataSource.Text, .NetworkLibrary = "DBMSSOCN",
                .InitialCatalog = masterDatabase, .UserID = tbUserID.Text, .Password = tbPassword.Password}
            ' The master connection is disposed by End Using before the new catalog is opened, so
            ' only one connection is open at any moment.
            Using masterCon As New SqlConnection(Builder.ConnectionString)
                masterCon.Open()
                ' The database name is fixed, so if EquipmentService already exists this throws a
                ' SqlException; control jumps to the Catch and no table is created.
                Using masterCmd As New SqlCommand("Create Database EquipmentService", masterCon)
                    masterCmd.ExecuteNonQuery()
                End Using
            End Using

            ' Reusing the builder keeps server, network library and credentials identical; only
            ' the catalog changes to the database just created.
            Builder.InitialCatalog = "EquipmentService"
            Using equipmentCon As New SqlConnection(Builder.ConnectionString)
                equipmentCon.Open()

                ' All CREATE TABLE statements travel as one batch, separated only by spaces. No
                ' foreign keys are declared: EquipmentList and ServiceLog hold category, group and
                ' fuel as text and link by EquipmentNumber. Quoted defaults such as '0' are
                ' converted by SQL Server to the int or float column type when an insert omits
                ' that column.
                Dim query As String = "Create Table Category(ID int IDENTITY(1, 1) PRIMARY KEY, Name Varchar(50),Status Int)" _
                    & " Create Table DefaultNote(ID int IDENTITY(1, 1) PRIMARY KEY,Default_Note Varchar(MAX))" _
                    & " Create Table EquipmentList(ID int IDENTITY(1, 1) PRIMARY KEY,EquipmentNumber INT Default '0'," _
                    & "Description Varchar(MAX),Groups Varchar(50),Category Varchar(50),Type Varchar(50),Status Varchar(50)," _
                    & "Manufacturer Varchar(50),Model Varchar(50),Year INT DEFAULT '0',Serial_VIN_Number Varchar(MAX) DEFAULT '0'," _
                    & "Fuel Varchar(50),License Varchar(50),Purchase_Date date,Bill_Rate Varchar(50),Equipment_Service_Miles INT DEFAULT '0'," _
                    & "Trans_Service_Miles INT DEFAULT '0',Service_Days INT DEFAULT '0'," _
                    & "Current_Miles INT DEFAULT '0',Last_Service_Miles INT DEFAULT '0'," _
                    & "Last_Trans_Service_Miles INT DEFAULT '0',Last_Service_Date date,Next_Service INT DEFAULT '0'," _
                    & "EquipmentPercent float DEFAULT '0',TransPercent float DEFAULT '0',DayPercent float DEFAULT '0',Date date) " _
                    & "Create Table EquipmentStatus(ID int IDENTITY(1, 1) PRIMARY KEY,Name Varchar(50))" _
                    & " Create Table Fuel(ID int IDENTITY(1, 1) PRIMARY KEY,Name Varchar(50),Status INT)" _
                    & " Create Table Groups(ID int IDENTITY(1, 1) PRIMARY KEY,Name Varchar(50),Status INT)" _
                    & " Create Table ServiceLog(ID int IDENTITY(1, 1) PRIMARY KEY,EquipmentNumber INT,Category Varchar(50),Groups Varchar(50),Current_Miles INT,Fuel float DEFAULT '0.0',FuelType Varchar(50)," _
                    & "Last_Service_Miles INT,Last_Trans_Service_Miles INT,Last_Service_Date date," _
                    & "Notes Varchar(MAX),Service_Hours float DEFAULT '0.0',Serviced_By Varchar(50),DateStamp date)" _
                    & " Create Table Types(ID int IDENTITY(1, 1) PRIMARY KEY,Name Varchar(50),Status INT)" _
                    & " Create Table Users(ID int IDENTITY(1, 1) PRIMARY KEY,Name1 Varchar(MAX),UserName Varchar(50)," _
                    & "Password Varchar(50),LoginLevel INT)" _
                    & " Create Table DataBaseVersion(ID int IDENTITY(1, 1) PRIMARY KEY,Version INT Default '1')" _
                    & " Create Table Employees(ID int IDENTITY(1, 1) PRIMARY KEY,Employee_Name Varchar(100),JobTitle Varchar(100))"

                ' The whole schema batch runs in this single call, so every table exists before
                ' any insert below uses it.
                Using dbCmd As New SqlCommand(query, equipmentCon)
                    dbCmd.ExecuteNonQuery()
                End Using

                '-- Add Data
                Dim query2 As String = "INSERT INTO Category (Name, Status)VALUES (@Name,@Status)"
                ' Each insert builds a fresh command with its own parameters, so one command's
                ' parameter collection is never added to a second time.
                Using addCmd1 As New SqlCommand(query2, equipmentCon)
                    addCmd1.Parameters.Add(New SqlParameter("@Name", SqlDbType.VarChar)).Value = "Service/Inspection"
                    ' The string "1" is converted to an integer for the Int parameter when the
                    ' command executes; text that is not numeric would fail at that point.
                    addCmd1.Parameters.Add(New SqlParameter("@Status", SqlDbType.Int)).Value = "1"
                    addCmd1.ExecuteNonQuery()
                End Using
                ' On the empty new table, the identity values follow insert order:
                ' Service/Inspection gets ID 1, Air Filter 2, Oil Sample 3 and Pins and Bushings
                ' 4.
                Using addCmd2 As New SqlCommand(query2, equipmentCon)
                    addCmd2.Parameters.Add(New SqlParameter("@Name", SqlDbType.VarChar)).Value = "Air Filter"
                    addCmd2.Parameters.Add(New SqlParameter("@Status", SqlDbType.Int)).Value = "1"
                    addCmd2.ExecuteNonQuery()
                End Using
                ' Reusing the name addCmd2 compiles because each Using block declares its own
                ' variable, scoped to that block.
                Using addCmd2 As New SqlCommand(query2, equipmentCon)
                    addCmd2.Parameters.Add(New SqlParameter("@Name", SqlDbType.VarChar)).Value = "Oil Sample"
                    addCmd2.Parameters.Add(New SqlParameter("@Status", SqlDbType.Int)).Value = "1"
                    addCmd2.ExecuteNonQuery()
                End Using
                Using addCmd2 As New SqlCommand(query2, equipmentCon)
                    addCmd2.Parameters.Add(New SqlParameter("@Name", SqlDbType.VarChar)).Value = "Pins and Bushings"
                    addCmd2.Parameters.Add(New SqlParameter("@Status", SqlDbType.Int)).Value = "1"
                    addCmd2.ExecuteNonQuery()
                End Using
                ' Three preset notes are stored, and they receive IDs 1 to 3 in the order written
                ' here.
                Dim query3 As String = "INSERT INTO DefaultNote (Default_Note)VALUES (@Default_Note)"
                Using addCmd3 As New SqlCommand(query3, equipmentCon)
                    addCmd3.Parameters.Add(New SqlParameter("@Default_Note", SqlDbType.VarChar)).Value = "Current mileage updated"
                    addCmd3.ExecuteNonQuery()
                End Using
                Using addCmd3 As New SqlCommand(query3, equipmentCon)
                    addCmd3.Parameters.Add(New SqlParameter("@Default_Note", SqlDbType.VarChar)).Value = "Equipment service completed"
                    addCmd3.ExecuteNonQuery()
                End Using
                Using addCmd3 As New SqlCommand(query3, equipmentCon)
                    addCmd3.Parameters.Add(New SqlParameter("@Default_Note", SqlDbType.VarChar)).Value = "Last 90 updated"
                    addCmd3.ExecuteNonQuery()
                End Using
                ' EquipmentStatus has no Status column, so only a name is bound. Active becomes ID
                ' 1 and Inactive ID 2, while EquipmentList.Status is a Varchar that stores text
                ' rather than one of these IDs.
                Dim query4 As String = "INSERT INTO EquipmentStatus (Name)VALUES (@Name)"
                Using addCmd4 As New SqlCommand(query4, equipmentCon)
                    addCmd4.Parameters.Add(New SqlParameter("@Name", SqlDbType.VarChar)).Value = "Active"
                    addCmd4.ExecuteNonQuery()
                End Using
                Using addCmd4 As New SqlCommand(query4, equipmentCon)
                    addCmd4.Parameters.Add(New SqlParameter("@Name", SqlDbType.VarChar)).Value = "Inactive"
                    addCmd4.ExecuteNonQuery()
                End Using
                ' Four fuel names are inserted, all with Status 1, and they receive IDs 1 to 4 in
                ' the order written here.
                Dim query5 As String = "INSERT INTO Fuel (Name,Status)VALUES (@Name,@Status)"
                Using addCmd5 As New SqlCommand(query5, equipmentCon)
                    addCmd5.Parameters.Add(New SqlParameter("@Name", SqlDbType.VarChar)).Value = "Unleaded"
                    addCmd5.Parameters.Add(New SqlParameter("@Status", SqlDbType.Int)).Value = "1"
                    addCmd5.ExecuteNonQuery()
                End Using
                Using addCmd5 As New SqlCommand(query5, equipmentCon)
                    addCmd5.Parameters.Add(New SqlParameter("@Name", SqlDbType.VarChar)).Value = "Diesel"
                    addCmd5.Parameters.Add(New SqlParameter("@Status", SqlDbType.Int)).Value = "1"
                    addCmd5.ExecuteNonQuery()
                End Using
                Using addCmd5 As New SqlCommand(query5, equipmentCon)
                    addCmd5.Parameters.Add(New SqlParameter("@Name", SqlDbType.VarChar)).Value = "None"
                    addCmd5.Parameters.Add(New SqlParameter("@Status", SqlDbType.Int)).Value = "1"
                    addCmd5.ExecuteNonQuery()
                End Using
                Using addCmd5 As New SqlCommand(query5, equipmentCon)
                    addCmd5.Parameters.Add(New SqlParameter("@Name", SqlDbType.VarChar)).Value = "Propane"
                    addCmd5.Parameters.Add(New SqlParameter("@Status", SqlDbType.Int)).Value = "1"
                    addCmd5.ExecuteNonQuery()
                End Using
                ' Two placeholder groups are created, each with Status 1.
                Dim query6 As String = "INSERT INTO Groups (Name,Status)VALUES (@Name,@Status)"
                Using addCmd6 As New SqlCommand(query6, equipmentCon)
                    addCmd6.Parameters.Add(New SqlParameter("@Name", SqlDbType.VarChar)).Value = "Department 1"
                    addCmd6.Parameters.Add(New SqlParameter("@Status", SqlDbType.Int)).Value = "1"
                    addCmd6.ExecuteNonQuery()
                End Using
                Using addCmd6 As New SqlCommand(query6, equipmentCon)
                    addCmd6.Parameters.Add(New SqlParameter("@Name", SqlDbType.VarChar)).Value = "Department 2"
                    addCmd6.Parameters.Add(New SqlParameter("@Status", SqlDbType.Int)).Value = "1"
                    addCmd6.ExecuteNonQuery()
                End Using
                ' Nine equipment types are inserted with Status 1, numbered by identity in this
                ' order: Truck is ID 1, and Compressor, added last, is ID 9.
                Dim query7 As String = "INSERT INTO Types (Name,Status)VALUES (@Name,@Status)"
                Using addCmd7 As New SqlCommand(query7, equipmentCon)
                    addCmd7.Parameters.Add(New SqlParameter("@Name", SqlDbType.VarChar)).Value = "Truck"
                    addCmd7.Parameters.Add(New SqlParameter("@Status", SqlDbType.Int)).Value = "1"
                    addCmd7.ExecuteNonQuery()
                End Using
                Using addCmd7 As New SqlCommand(query7, equipmentCon)
                    addCmd7.Parameters.Add(New SqlParameter("@Name", SqlDbType.VarChar)).Value = "Car"
                    addCmd7.Parameters.Add(New SqlParameter("@Status", SqlDbType.Int)).Value = "1"
                    addCmd7.ExecuteNonQuery()
                End Using
                Using addCmd7 As New SqlCommand(query7, equipmentCon)
                    addCmd7.Parameters.Add(New SqlParameter("@Name", SqlDbType.VarChar)).Value = "Pickup"
                    addCmd7.Parameters.Add(New SqlParameter("@Status", SqlDbType.Int)).Value = "1"
                    addCmd7.ExecuteNonQuery()
                End Using
                Using addCmd7 As New SqlCommand(query7, equipmentCon)
                    addCmd7.Parameters.Add(New SqlParameter("@Name", SqlDbType.VarChar)).Value = "Equipment"
                    addCmd7.Parameters.Add(New SqlParameter("@Status", SqlDbType.Int)).Value = "1"
                    addCmd7.ExecuteNonQuery()
                End Using
                Using addCmd7 As New SqlCommand(query7, equipmentCon)
                    addCmd7.Parameters.Add(New SqlParameter("@Name", SqlDbType.VarChar)).Value = "Other"
                    addCmd7.Parameters.Add(New SqlParameter("@Status", SqlDbType.Int)).Value = "1"
                    addCmd7.ExecuteNonQuery()
                End Using
                Using addCmd7 As New SqlCommand(query7, equipmentCon)
                    addCmd7.Parameters.Add(New SqlParameter("@Name", SqlDbType.VarChar)).Value = "Welder"
                    addCmd7.Parameters.Add(New SqlParameter("@Status", SqlDbType.Int)).Value = "1"
                    addCmd7.ExecuteNonQuery()
                End Using
                Using addCmd7 As New SqlCommand(query7, equipmentCon)
                    addCmd7.Parameters.Add(New SqlParameter("@Name", SqlDbType.VarChar)).Value = "Trailer"
                    addCmd7.Parameters.Add(New SqlParameter("@Status", SqlDbType.Int)).Value = "1"
                    addCmd7.ExecuteNonQuery()
                End Using
                Using addCmd7 As New SqlCommand(query7, equipmentCon)
                    addCmd7.Parameters.Add(New SqlParameter("@Name", SqlDbType.VarChar)).Value = "Generator"
                    addCmd7.Parameters.Add(New SqlParameter("@Status", SqlDbType.Int)).Value = "1"
                    addCmd7.ExecuteNonQuery()
                End Using
                Using addCmd7 As New SqlCommand(query7, equipmentCon)
                    addCmd7.Parameters.Add(New SqlParameter("@Name", SqlDbType.VarChar)).Value = "Compressor"
                    addCmd7.Parameters.Add(New SqlParameter("@Status", SqlDbType.Int)).Value = "1"
                    addCmd7.ExecuteNonQuery()
                End Using
                ' Three accounts are created with LoginLevel 1, 2 and 3 for view only, service and
                ' admin. The Password column receives each value exactly as written here.
                Dim query8 As String = "INSERT INTO Users (Name1,UserName,Password,LoginLevel)VALUES (@Name1,@UserName,@Password,@LoginLevel)"
                Using addCmd8 As New SqlCommand(query8, equipmentCon)
                    addCmd8.Parameters.Add(New SqlParameter("@Name1", SqlDbType.VarChar)).Value = "View Only"
                    addCmd8.Parameters.Add(New SqlParameter("@UserName", SqlDbType.VarChar)).Value = "user"
                    addCmd8.Parameters.Add(New SqlParameter("@Password", SqlDbType.VarChar)).Value = "12345"
                    addCmd8.Parameters.Add(New SqlParameter("@LoginLevel", SqlDbType.Int)).Value = "1"
                    addCmd8.ExecuteNonQuery()
                End Using
                Using addCmd8 As New SqlCommand(query8, equipmentCon)
                    addCmd8.Parameters.Add(New SqlParameter("@Name1", SqlDbType.VarChar)).Value = "Service"
                    addCmd8.Parameters.Add(New SqlParameter("@UserName", SqlDbType.VarChar)).Value = "service"
                    addCmd8.Parameters.Add(New SqlParameter("@Password", SqlDbType.VarChar)).Value = "12345"
                    addCmd8.Parameters.Add(New SqlParameter("@LoginLevel", SqlDbType.Int)).Value = "2"
                    addCmd8.ExecuteNonQuery()
                End Using
                Using addCmd8 As New SqlCommand(query8, equipmentCon)
                    addCmd8.Parameters.Add(New SqlParameter("@Name1", SqlDbType.VarChar)).Value = "Admin"
                    addCmd8.Parameters.Add(New SqlParameter("@UserName", SqlDbType.VarChar)).Value = "admin"
                    addCmd8.Parameters.Add(New SqlParameter("@Password", SqlDbType.VarChar)).Value = "admin123"
                    addCmd8.Parameters.Add(New SqlParameter("@LoginLevel", SqlDbType.Int)).Value = "3"
                    addCmd8.ExecuteNonQuery()
                End Using
                Dim query9 As String = "INSERT INTO DataBaseVersion (Version)VALUES (@Version)"
                Using addCmd9 As New SqlCommand(query9, equipmentCon)
                    ' The version row takes SQL_DatabaseVersion, initialized to 2, instead of the
                    ' column default of 1, so a newly created database records the version the
                    ' program declares.
                    addCmd9.Parameters.Add(New SqlParameter("@Version", SqlDbType.Int)).Value = SQL_DatabaseVersion
                    addCmd9.ExecuteNonQuery()
                End Using
                Dim query10 As String = "INSERT INTO Employees (Employee_Name, JobTitle)VALUES (@Employee_Name,@JobTitle)"
                ' A single sample employee is added, so the Employees table starts with one row.
                Using addCmd10 As New SqlCommand(query10, equipmentCon)
                    addCmd10.Parameters.Add(New SqlParameter("@Employee_Name", SqlDbType.VarChar)).Value = "Employee 1"
                    addCmd10.Parameters.Add(New SqlParameter("@JobTitle", SqlDbType.VarChar)).Value = "Service Technician"
                    addCmd10.ExecuteNonQuery()
                End Using
            End Using
            ' This line is reached only if every statement above succeeded, because any exception
            ' jumps straight to the Catch.
            MsgBox("Database Created Successfully.", MsgBoxStyle.Information)
        Catch ex As Exception
            ' ex.ToString shows the exception type, message and stack trace, including SQL
            ' Server's error text for a failed statement.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' No Try block is used, so connection and drop errors propagate to the caller. With
    ''' SQLDataPath left at its initial empty string, Open throws InvalidOperationException. The
    ''' connection must target a database other than EquipmentService, because SQL Server refuses to
    ''' drop a database the session is using.
    ''' </summary>
    Public Sub DeleteSQLDB()

        Using conn As New SqlConnection(SQLDataPath)

            conn.Open()

            ' DROP DATABASE also fails while any other session holds a connection to
            ' EquipmentService.
            Using cmd As New SqlCommand("Drop Database EquipmentService", conn) With {
                .CommandType = CommandType.Text
            }

                cmd.ExecuteNonQuery()

                ' This closes the same conn object; the outer End Using then disposes it, and
                ' closing an already closed connection has no further effect.
                cmd.Connection.Close()
            End Using
        End Using

    End Sub

End Class
