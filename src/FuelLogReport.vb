''' <summary>
''' The fuel log: the fuel logged in the chosen dates and numbers.
''' </summary>
Public Class FuelLogReport
    Inherits LogReport

    Public Sub New()
        MyBase.New("DateStamp", "EquipmentNumber", "Category", "Groups", "Current_Miles", "Fuel", "FuelType")
    End Sub
End Class
