''' <summary>
''' The equipment report: the chosen units' details.
''' </summary>
Public Class EquipmentReport
    Inherits QueryReport

    Public Sub New()
        MyBase.New("EquipmentNumber", "Description", "Groups", "Category", "Type", "Status", "Manufacturer", "Model", "Year", "Serial_VIN_Number", "Fuel", "License", "Purchase_Date", "Bill_Rate")
    End Sub
End Class
