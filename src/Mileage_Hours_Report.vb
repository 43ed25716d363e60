''' <summary>
''' The current reading report: the chosen units' current and last service miles or hours.
''' </summary>
Public Class Mileage_Hours_Report
    Inherits QueryReport

    Public Sub New()
        MyBase.New("EquipmentNumber", "Description", "Groups", "Category", "Current_Miles", "Last_Service_Miles", "Last_Trans_Service_Miles", "Last_Service_Date")
    End Sub
End Class
