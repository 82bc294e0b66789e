''' <summary>
''' Delivery record linking an order, customer, seller and branch with the amounts pagar, pagado and
''' devuelto, plus Estado and a StatusType number.
''' </summary>
Public Class EnvioFood
    Public Property devuelto As Decimal
    Public Property Estado As Integer
    Public Property fecha As Date
    Public Property IdCliente As String
    Public Property IdEnvio As Long
    Public Property IdPedido As Integer
    Public Property IdSucursal As String
    Public Property IdVendedor As String
    Public Property pagado As Decimal
    Public Property pagar As Decimal
    Public Property StatusType As Integer
End Class
