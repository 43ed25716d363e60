''' <summary>
''' The service log: the services logged in the chosen dates and numbers.
''' </summary>
Public Class ServiceLog
    Inherits LogReport

    Public Sub New()
        MyBase.New("DateStamp", "EquipmentNumber", "Category", "Groups", "Current_Miles", "Last_Service_Miles", "Notes", "Service_Hours", "Serviced_By")
    End Sub
End Class
