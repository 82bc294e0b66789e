''' <summary>
''' Order line: product, quantity, price and SubTotal under a Long IdPedido, with its own
''' IdDetPedidoMobil key.
''' </summary>
Public Class DetOrderMobile
    Public Property Cantidad As Decimal
    Public Property IdDetPedidoMobil As Long
    Public Property IdPedido As Long
    Public Property IdProducto As String
    Public Property Precio As Decimal
    Public Property StatusType As Integer
    Public Property SubTotal As Decimal
End Class
