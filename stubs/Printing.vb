' A plain stand-in for DevExpress WPF v22.2 and its reports (not served by any registry): a report
' of bands of labels that CreateDocument prints as lines of text, one for the page header and one
' for each row of the data source, and a preview that shows those lines under the report's
' parameters, which the user can change and submit.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports DevExpress.XtraReports.Parameters
Imports DevExpress.XtraReports.UI

Namespace DevExpress.XtraReports.Parameters

    ''' <summary>
    ''' The preview's parameter boxes feed these values, and Submit writes the typed text back and
    ''' calls CreateDocument, which raises DataSourceDemanded before it reads the rows.
    ''' </summary>
    Public Class Parameter
        Public Property Name As String
        Public Property Description As String
        Public Property Value As Object
    End Class

End Namespace

Namespace DevExpress.XtraReports.UI

    Public Class ExpressionBinding
        Friend ReadOnly PropertyName As String
        Friend ReadOnly Expression As String

        ''' <summary>
        ''' eventName is ignored, and the expression must be a single [Field]. DevExpress evaluates
        ''' full criteria expressions.
        ''' </summary>
        Public Sub New(eventName As String, propertyName As String, expression As String)
            Me.PropertyName = propertyName
            Me.Expression = expression
        End Sub
    End Class

    Public Class XRLabel
        Public Property Text As String = ""
        ''' <summary>
        ''' Unused here: cells follow the order of the band's Controls and are as wide as their
        ''' widest text, whereas DevExpress places each label by these.
        ''' </summary>
        Public Property LeftF As Single
        Public Property WidthF As Single
        Public Property TextFormatString As String
        Public ReadOnly Property ExpressionBindings As New List(Of ExpressionBinding)

        ''' <summary>The label's text for one row: a Text binding of the form [Field] shows that field.</summary>
        Friend Function Print(row As Object) As String
            Dim Result = Text
            For Each Binding In ExpressionBindings.Where(Function(b) b.PropertyName = "Text")
                Dim Value = TypeDescriptor.GetProperties(row)(Binding.Expression.Trim("["c, "]"c)).GetValue(row)
                Result = If(String.IsNullOrEmpty(TextFormatString), Convert.ToString(Value), String.Format(TextFormatString, Value))
            Next
            Return Result
        End Function
    End Class

    Public MustInherit Class Band
        Public ReadOnly Property Controls As New List(Of XRLabel)
    End Class

    Public Class PageHeaderBand
        Inherits Band
    End Class

    Public Class DetailBand
        Inherits Band
    End Class

    Public Class XtraReport
        Public ReadOnly Property Bands As New List(Of Band)
        Public ReadOnly Property Parameters As New List(Of Parameter)
        Public Property DataSource As Object

        ''' <summary>Raised when the document is created, before the data source is read.</summary>
        Public Event DataSourceDemanded As EventHandler(Of EventArgs)

        Friend ReadOnly Property Document As New List(Of String)

        Public Sub CreateDocument()
            RaiseEvent DataSourceDemanded(Me, EventArgs.Empty)
            Dim Lines As New List(Of String())
            For Each Header In Bands.OfType(Of PageHeaderBand)()
                Lines.Add(Header.Controls.Select(Function(c) c.Text).ToArray())
            Next
            Dim Rows = If(TypeOf DataSource Is IListSource, CType(DataSource, IListSource).GetList(), TryCast(DataSource, IEnumerable))
            If Rows IsNot Nothing Then
                For Each Row In Rows
                    For Each Detail In Bands.OfType(Of DetailBand)()
                        Lines.Add(Detail.Controls.Select(Function(c) c.Print(Row)).ToArray())
                    Next
                Next
            End If
            ' Each column is as wide as its widest cell.
            Dim Widths As New List(Of Integer)
            For Each Line In Lines
                For i = 0 To Line.Length - 1
                    If i = Widths.Count Then Widths.Add(0)
                    Widths(i) = Math.Max(Widths(i), Line(i).Length)
                Next
            Next
            Document.Clear()
            For Each Line In Lines
                Document.Add(String.Join("  ", Line.Select(Function(cell, i) cell.PadRight(Widths(i)))))
            Next
        End Sub
    End Class

End Namespace

Namespace DevExpress.Xpf.Printing

    Public Class DocumentPreviewControl
        Inherits DockPanel

        Private ReadOnly Fields As New WrapPanel
        Private ReadOnly Pages As New TextBox With {
            .IsReadOnly = True,
            .FontFamily = New FontFamily("Consolas"),
            .HorizontalScrollBarVisibility = ScrollBarVisibility.Auto,
            .VerticalScrollBarVisibility = ScrollBarVisibility.Auto
        }

        Public Sub New()
            SetDock(Fields, Dock.Top)
            Children.Add(Fields)
            Children.Add(Pages)
            AddHandler Loaded, AddressOf ShowReport
        End Sub

        ''' <summary>The report whose created document is shown.</summary>
        Public Property DocumentSource As Object

        Private Sub ShowReport(sender As Object, e As RoutedEventArgs)
            Dim Report = TryCast(DocumentSource, XtraReport)
            If Report Is Nothing Then Return
            Fields.Children.Clear()
            Dim Boxes As New Dictionary(Of Parameter, TextBox)
            For Each Parameter In Report.Parameters
                Boxes(Parameter) = New TextBox With {.Text = Convert.ToString(Parameter.Value), .MinWidth = 90, .Margin = New Thickness(0, 5, 10, 5)}
                Fields.Children.Add(New Label With {.Content = If(Parameter.Description, Parameter.Name)})
                Fields.Children.Add(Boxes(Parameter))
            Next
            If Boxes.Count > 0 Then
                Dim Submit As New Button With {.Content = "Submit", .MinWidth = 75, .Margin = New Thickness(0, 5, 0, 5)}
                AddHandler Submit.Click,
                    Sub()
                        For Each Box In Boxes
                            ' Stored as the typed string, whereas a DevExpress parameter converts
                            ' input to its Type.
                            Box.Key.Value = Box.Value.Text
                        Next
                        Report.CreateDocument()
                        Pages.Text = String.Join(Environment.NewLine, Report.Document)
                    End Sub
                Fields.Children.Add(Submit)
            End If
            Pages.Text = String.Join(Environment.NewLine, Report.Document)
        End Sub
    End Class

End Namespace
