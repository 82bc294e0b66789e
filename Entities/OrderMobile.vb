''' <summary>
''' Mobile order header with customer, address, order and payment dates, payment type, and a Single
''' total and coordinates; IdPedido and IdFecha are strings and StatusType holds an
''' Enumerator.StatusType number.
''' </summary>
Public Class OrderMobile
    Public Property cliente As String
    Public Property direccion As String
    Public Property Estado As Integer
    Public Property fechaPago As Date
    Public Property fechaPedido As Date
    Public Property IdFecha As String
    Public Property IdPedido As String
    Public Property IdUsuario As String
    Public Property Latitud As Single
    Public Property Longitud As Single
    Public Property StatusType As Integer
    Public Property tipoPago As String
    Public Property total As Single
End Class
