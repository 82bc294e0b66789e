''' <summary>
''' Purchase detail line: product, description, quantity, price and SubTotal under IdCompra.
''' </summary>
Public Class DetailCompras
    Public Property Cantidad As Decimal
    Public Property Descripcion As String
    Public Property IdCompra As Long
    Public Property IdProducto As String
    Public Property Precio As Decimal
    Public Property SubTotal As Decimal
End Class
