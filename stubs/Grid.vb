' A plain stand-in for DevExpress WPF v22.2 (not served by any registry): a grid whose table view is
' a WPF DataGrid. Its columns are made from the fields of ItemsSource; rows can be edited, added,
' deleted, grouped, exported as comma-separated text (whatever the file type, since no spreadsheet
' or PDF is rendered) and shown in a preview window.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports DevExpress.Xpf.Editors.Settings

Namespace DevExpress.Xpf.Grid

    ''' <summary>
    ''' Each GridColumn holds a DataGridTextColumn that the column collection adds to the view,
    ''' along with a link back to the grid, so that a GroupIndex change regroups the rows through
    ''' the source's default collection view.
    ''' </summary>
    Public Enum AutoGenerateColumnsMode
        None
        AddNew
    End Enum

    Public Enum NewItemRowPosition
        None
        Top
        Bottom
    End Enum

    Public Class GridColumn
        Friend ReadOnly Column As New DataGridTextColumn
        Friend Grid As GridControl
        Private Field As String
        Private Group As Integer = -1
        Private Settings As BaseEditSettings

        Public Property FieldName As String
            Get
                Return Field
            End Get
            Set(value As String)
                Field = value
                Column.Header = value
                UpdateBinding()
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return Column.Visibility = Visibility.Visible
            End Get
            Set(value As Boolean)
                Column.Visibility = If(value, Visibility.Visible, Visibility.Collapsed)
            End Set
        End Property

        Public Property GroupIndex As Integer
            Get
                Return Group
            End Get
            Set(value As Integer)
                Group = value
                If Grid IsNot Nothing Then Grid.ApplyGrouping()
            End Set
        End Property

        Public Property EditSettings As BaseEditSettings
            Get
                Return Settings
            End Get
            Set(value As BaseEditSettings)
                Settings = value
                UpdateBinding()
            End Set
        End Property

        Private Sub UpdateBinding()
            Dim Format = TryCast(Settings, TextEditSettings)
            Column.Binding = New Binding(Field) With {.StringFormat = Format?.DisplayFormat}
        End Sub
    End Class

    Public Class GridColumnCollection
        Inherits Collection(Of GridColumn)

        Private ReadOnly Grid As GridControl

        Friend Sub New(grid As GridControl)
            Me.Grid = grid
        End Sub

        ''' <summary>The column of that field, or Nothing.</summary>
        Default Public Overloads ReadOnly Property Item(fieldName As String) As GridColumn
            Get
                Return Items.FirstOrDefault(Function(c) c.FieldName = fieldName)
            End Get
        End Property

        Protected Overrides Sub InsertItem(index As Integer, item As GridColumn)
            MyBase.InsertItem(index, item)
            item.Grid = Grid
            Grid.View.Columns.Add(item.Column)
        End Sub
    End Class

    Public Class AutoGeneratingColumnEventArgs
        Inherits EventArgs

        Public Sub New(column As GridColumn)
            Me.Column = column
        End Sub

        Public Property Column As GridColumn
    End Class

    Public Class GridControl
        Inherits ContentControl

        Private Source As Object
        Private TableView As TableView

        Public Event AutoGeneratingColumn(sender As Object, e As AutoGeneratingColumnEventArgs)

        Public Sub New()
            Columns = New GridColumnCollection(Me)
            View = New TableView
        End Sub

        Public ReadOnly Property Columns As GridColumnCollection

        Public Property AutoGenerateColumns As AutoGenerateColumnsMode

        Public Property View As TableView
            Get
                Return TableView
            End Get
            Set(value As TableView)
                TableView = value
                value.Grid = Me
                Content = value
            End Set
        End Property

        ''' <summary>
        ''' With AutoGenerateColumns AddNew, each field of the new source that has no column yet
        ''' gets one, after AutoGeneratingColumn has been raised for it.
        ''' </summary>
        Public Property ItemsSource As Object
            Get
                Return Source
            End Get
            Set(value As Object)
                Source = value
                ' Columns are generated only for an ITypedList source such as a DataView, and rows
                ' are shown only for an IEnumerable. A DataTable is neither, so it shows nothing
                ' here, while DevExpress binds a DataTable directly.
                If AutoGenerateColumns = AutoGenerateColumnsMode.AddNew AndAlso TypeOf value Is ITypedList Then
                    For Each Field As PropertyDescriptor In CType(value, ITypedList).GetItemProperties(Nothing)
                        If Columns(Field.Name) Is Nothing Then
                            Dim e As New AutoGeneratingColumnEventArgs(New GridColumn With {.FieldName = Field.Name})
                            RaiseEvent AutoGeneratingColumn(Me, e)
                            Columns.Add(e.Column)
                        End If
                    Next
                End If
                View.ItemsSource = TryCast(value, IEnumerable)
                ApplyGrouping()
            End Set
        End Property

        ''' <summary>Groups the rows by the columns with a GroupIndex, in the order of that index.</summary>
        Friend Sub ApplyGrouping()
            If Source Is Nothing Then Return
            Dim Groups = CollectionViewSource.GetDefaultView(Source).GroupDescriptions
            Groups.Clear()
            For Each Column In Columns.Where(Function(c) c.GroupIndex >= 0).OrderBy(Function(c) c.GroupIndex)
                Groups.Add(New PropertyGroupDescription(Column.FieldName))
            Next
        End Sub
    End Class

    Public Class TableViewCommands
        Public Property AddNewRow As ICommand
        Public Property DeleteFocusedRow As ICommand
    End Class

    Friend Class ViewCommand
        Implements ICommand

        Private ReadOnly Action As Action

        Public Sub New(action As Action)
            Me.Action = action
        End Sub

        Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged

        Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
            Return True
        End Function

        Public Sub Execute(parameter As Object) Implements ICommand.Execute
            Action()
        End Sub
    End Class

    Public Class TableView
        Inherits DataGrid

        Private NewRowPosition As NewItemRowPosition

        Public Sub New()
            AutoGenerateColumns = False
            CanUserAddRows = False
            Dim Header As New FrameworkElementFactory(GetType(TextBlock))
            Header.SetBinding(TextBlock.TextProperty, New Binding("Name"))
            Header.SetValue(TextBlock.FontWeightProperty, FontWeights.Bold)
            GroupStyle.Add(New GroupStyle With {.HeaderTemplate = New DataTemplate With {.VisualTree = Header}})
            Commands = New TableViewCommands With {
                .AddNewRow = New ViewCommand(AddressOf AddNewRow),
                .DeleteFocusedRow = New ViewCommand(Sub() DeleteCommand.Execute(Nothing, Me))
            }
        End Sub

        Public ReadOnly Property Commands As TableViewCommands

        ''' <summary>
        ''' Ignored here: no group panel is drawn. In DevExpress this shows the panel where columns
        ''' are dragged to group by them.
        ''' </summary>
        Public Property ShowGroupPanel As Boolean

        ''' <summary>The items shown as the rows' context menu, bound to the grid.</summary>
        Public ReadOnly Property RowCellMenuCustomizations As New List(Of Object)

        Public Property NewItemRowPosition As NewItemRowPosition
            Get
                Return NewRowPosition
            End Get
            Set(value As NewItemRowPosition)
                NewRowPosition = value
                ' Top and Bottom act alike here, since the WPF DataGrid always puts its new-row
                ' placeholder last. DevExpress shows the new item row at the top for Top.
                CanUserAddRows = value <> NewItemRowPosition.None
            End Set
        End Property

        Friend Property Grid As GridControl

        ''' <summary>
        ''' Made once the view is loaded, since XAML hands the view to its grid before filling it.
        ''' </summary>
        Private Sub ShowRowCellMenu(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
            If ContextMenu IsNot Nothing OrElse RowCellMenuCustomizations.Count = 0 Then Return
            ContextMenu = New ContextMenu With {.ItemsSource = RowCellMenuCustomizations}
            For Each Item In RowCellMenuCustomizations.OfType(Of Primitives.ButtonBase)()
                Item.DataContext = Grid
                AddHandler Item.Click, Sub() ContextMenu.IsOpen = False
            Next
        End Sub

        ''' <summary>Focus leaving the grid, as for a click on Save, commits the row being edited.</summary>
        Protected Overrides Sub OnLostKeyboardFocus(e As KeyboardFocusChangedEventArgs)
            MyBase.OnLostKeyboardFocus(e)
            Dim Target = TryCast(e.NewFocus, Media.Visual)
            If Target Is Nothing OrElse Not IsAncestorOf(Target) Then CommitEdit(DataGridEditingUnit.Row, True)
        End Sub

        Private Sub AddNewRow()
            CommitEdit(DataGridEditingUnit.Row, True)
            Dim Rows = CType(Items, IEditableCollectionView)
            Dim Row = Rows.AddNew()
            Rows.CommitNew()
            SelectedItem = Row
            ScrollIntoView(Row)
        End Sub

        Public Sub ExportToCsv(path As String)
            Export(path)
        End Sub

        Public Sub ExportToXlsx(path As String)
            Export(path)
        End Sub

        Public Sub ExportToXls(path As String)
            Export(path)
        End Sub

        Public Sub ExportToRtf(path As String)
            Export(path)
        End Sub

        Public Sub ExportToHtml(path As String)
            Export(path)
        End Sub

        Public Sub ExportToPdf(path As String)
            Export(path)
        End Sub

        ''' <summary>Writes the visible columns of every row, a line of field names first.</summary>
        Private Sub Export(path As String)
            Dim Shown = Grid.Columns.Where(Function(c) c.Visible).ToList()
            Using Writer As New StreamWriter(path)
                Writer.WriteLine(String.Join(",", Shown.Select(Function(c) Quote(c.FieldName))))
                For Each Row In Items
                    If Row Is CollectionView.NewItemPlaceholder Then Continue For
                    Dim Fields = TypeDescriptor.GetProperties(Row)
                    Writer.WriteLine(String.Join(",", Shown.Select(Function(c) Quote(Convert.ToString(Fields(c.FieldName).GetValue(Row))))))
                Next
            End Using
        End Sub

        Private Shared Function Quote(text As String) As String
            Return """" & text.Replace("""", """""") & """"
        End Function

        ''' <summary>Shows the same rows and visible columns, read-only, in a window of their own.</summary>
        Public Sub ShowPrintPreview(owner As Window)
            Dim Copy As New DataGrid With {.ItemsSource = ItemsSource, .AutoGenerateColumns = False, .IsReadOnly = True}
            For Each Column In Grid.Columns.Where(Function(c) c.Visible)
                Copy.Columns.Add(New DataGridTextColumn With {.Header = Column.FieldName, .Binding = Column.Column.Binding})
            Next
            Dim Preview As New Window With {.Owner = owner, .Title = "Print Preview", .Content = Copy}
            Preview.Show()
        End Sub
    End Class

End Namespace
