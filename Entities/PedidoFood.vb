''' <summary>
''' Food order header: customer with Nit and Nombre, seller, user, Monto, date, Estado and a
''' StatusType number, with a string IdPedido.
''' </summary>
Public Class PedidoFood
    Public Property Descripcion As String
    Public Property Estado As Integer
    Public Property Fecha As Date
    Public Property IdCliente As String
    Public Property IdPedido As String
    Public Property IdUsuario As String
    Public Property IdVendedor As String
    Public Property Monto As Decimal
    Public Property Nit As String
    Public Property Nombre As String
    Public Property StatusType As Integer
End Class
