''' <summary>
''' Inventory document header: date, warehouse, user, document number, Tipo, Estado and a StatusType
''' number.
''' </summary>
Public Class InventarioMobil
    Public Property Descripcion As String
    Public Property Estado As Integer
    Public Property Fecha As Date
    Public Property IdAlmacen As String
    Public Property IdUsuario As String
    Public Property NroDoc As Integer
    Public Property StatusType As Integer
    Public Property Tipo As Integer
End Class
