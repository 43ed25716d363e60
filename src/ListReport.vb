Imports System.Data.SqlClient
Imports DevExpress.XtraReports.Parameters
Imports DevExpress.XtraReports.UI

''' <summary>
''' The layout and the reading that the reports share. When the document is created, the rows of
''' ReadCommand are read over Connection1 and listed under a line of column captions, one line of
''' fields a row, each bound to its column; the percent columns show as percents.
''' </summary>
Public MustInherit Class ListReport
    Inherits XtraReport

    Public Connection1 As String = ""

    Protected Sub New(ParamArray Columns As String())
        Dim Header As New PageHeaderBand
        Dim Detail As New DetailBand
        ' The columns share the 6.5 inches (650 hundredths) between the page's margins.
        Dim Width As Single = 650 / Columns.Length
        For i = 0 To Columns.Length - 1
            Header.Controls.Add(New XRLabel With {.Text = Columns(i), .LeftF = i * Width, .WidthF = Width})
            Dim Field As New XRLabel With {.LeftF = i * Width, .WidthF = Width}
            Field.ExpressionBindings.Add(New ExpressionBinding("BeforePrint", "Text", "[" & Columns(i) & "]"))
            ' EquipmentPercent, TransPercent and DayPercent hold fractions, so 0.5 shows as 50 %.
            If Columns(i).EndsWith("Percent") Then Field.TextFormatString = "{0:p}"
            Detail.Controls.Add(Field)
        Next
        Bands.Add(Header)
        Bands.Add(Detail)
    End Sub

    Protected MustOverride Function ReadCommand(Connection As SqlConnection) As SqlCommand

    Private Sub ListReport_DataSourceDemanded(sender As Object, e As EventArgs) Handles MyBase.DataSourceDemanded
        Try
            Using Connection As New SqlConnection(Connection1)
                Using command As SqlCommand = ReadCommand(Connection)
                    Using adapter As New SqlDataAdapter(command)
                        Dim table As New DataTable
                        adapter.Fill(table)
                        DataSource = table
                    End Using
                End Using
            End Using
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
End Class

''' <summary>
''' A report of the EquipmentList rows that Query1, the whole SELECT that its caller builds, reads.
''' </summary>
Public MustInherit Class QueryReport
    Inherits ListReport

    Public Query1 As String = ""

    Protected Sub New(ParamArray Columns As String())
        MyBase.New(Columns)
    End Sub

    Protected Overrides Function ReadCommand(Connection As SqlConnection) As SqlCommand
        Return New SqlCommand(Query1, Connection)
    End Function
End Class

''' <summary>
''' A report of the ServiceLog rows dated from P1_StartDate to P1_EndDate whose equipment number
''' lies from P_EQNumber to P_EQNumberEnd, in order of number and date. The parameters show with
''' the preview, where the user can change them.
''' </summary>
Public MustInherit Class LogReport
    Inherits ListReport

    Public P1_StartDate As New Parameter With {.Name = "P1_StartDate", .Description = "Start Date"}
    Public P1_EndDate As New Parameter With {.Name = "P1_EndDate", .Description = "End Date"}
    Public P_EQNumber As New Parameter With {.Name = "P_EQNumber", .Description = "From Number"}
    Public P_EQNumberEnd As New Parameter With {.Name = "P_EQNumberEnd", .Description = "To Number"}

    Protected Sub New(ParamArray Columns As String())
        MyBase.New(Columns)
        Parameters.Add(P1_StartDate)
        Parameters.Add(P1_EndDate)
        Parameters.Add(P_EQNumber)
        Parameters.Add(P_EQNumberEnd)
    End Sub

    Protected Overrides Function ReadCommand(Connection As SqlConnection) As SqlCommand
        Dim command As New SqlCommand("Select * from ServiceLog where DateStamp >= @StartDate and DateStamp <= @EndDate and EquipmentNumber >= @EQNumber and EquipmentNumber <= @EQNumberEnd order by EquipmentNumber, DateStamp", Connection)
        command.Parameters.Add(New SqlParameter("@StartDate", SqlDbType.Date)).Value = P1_StartDate.Value
        command.Parameters.Add(New SqlParameter("@EndDate", SqlDbType.Date)).Value = P1_EndDate.Value
        command.Parameters.Add(New SqlParameter("@EQNumber", SqlDbType.Int)).Value = P_EQNumber.Value
        command.Parameters.Add(New SqlParameter("@EQNumberEnd", SqlDbType.Int)).Value = P_EQNumberEnd.Value
        Return command
    End Function
End Class
