''' <summary>
''' The service report: the chosen units' readings and how far each is into its service intervals.
''' </summary>
Public Class ServiceReport
    Inherits QueryReport

    Public Sub New()
        MyBase.New("EquipmentNumber", "Groups", "Category", "Description", "Current_Miles", "Last_Service_Miles", "Last_Service_Date", "EquipmentPercent", "TransPercent", "DayPercent")
    End Sub
End Class
