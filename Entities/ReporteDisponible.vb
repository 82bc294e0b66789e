''' <summary>
''' Stock line per product and warehouse with description and Saldo, Pedidos and Disponible
''' quantities.
''' </summary>
Public Class ReporteDisponible
    Public Property Descripcion As String
    Public Property Disponible As Decimal
    Public Property IdAlmacen As String
    Public Property IdProducto As String
    Public Property Pedidos As Decimal
    Public Property Saldo As Decimal
End Class
