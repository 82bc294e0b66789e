''' <summary>
''' Order count and amount total, as getHistPedidos returns them for one customer.
''' </summary>
Public Class HistPedidos
    Public Property TotalMonto As Double
    Public Property TotalPedidos As Double
End Class
