''' <summary>
''' Payment taken by a collector: customer name, amount, date and description.
''' </summary>
Public Class PauroPagos
    Public Property Cliente As String
    Public Property Descripcion As String
    Public Property Fecha As Date
    Public Property IdCliente As String
    Public Property IdCobrador As String
    Public Property Monto As Double
End Class
