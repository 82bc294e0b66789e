''' <summary>
''' Food order line: product, quantity, price, SubTotal, Comanda number and the Inicio, Fin and
''' Entrega times, keyed by IdDetPedido under IdPedido, with Estado and a StatusType number.
''' </summary>
Public Class detPedidoFood
    Public Property Cantidad As Decimal
    Public Property Comanda As Integer
    Public Property Descripcion As String
    Public Property Entrega As Date
    Public Property Estado As Integer
    Public Property Fin As Date
    Public Property IdDetPedido As String
    Public Property IdPedido As Integer
    Public Property IdProducto As String
    Public Property IdSucursal As String
    Public Property Inicio As Date
    Public Property Precio As Decimal
    Public Property StatusType As Integer
    Public Property SubTotal As Decimal
End Class
