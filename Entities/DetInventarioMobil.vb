''' <summary>
''' Product line with quantity, cost, price, SubTotal, Tipo and five text slots Pos1 to Pos5;
''' IdRegistro identifies its parent record and StatusType holds an Enumerator.StatusType number.
''' </summary>
Public Class DetInventarioMobil
    Public Property Cantidad As Decimal
    Public Property Costo As Decimal
    Public Property Descripcion As String
    Public Property Estado As Integer
    Public Property IdProducto As String
    Public Property IdRegistro As Integer
    Public Property Pos1 As String
    Public Property Pos2 As String
    Public Property Pos3 As String
    Public Property Pos4 As String
    Public Property Pos5 As String
    Public Property Precio As Decimal
    Public Property StatusType As Integer
    Public Property SubTotal As Decimal
    Public Property Tipo As Integer
End Class
