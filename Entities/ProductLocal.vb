''' <summary>
''' Branch product row with comanda id, printer and photo; PrecioVenta is held as a String beside a
''' Decimal PrecioCosto.
''' </summary>
Public Class ProductLocal
    Public Property Descripcion As String
    Public Property Estado As Integer
    Public Property Foto As String
    Public Property IdComanda As String
    Public Property IdGrupo As String
    Public Property IdProducto As String
    Public Property IdSucursal As String
    Public Property Impresora As String
    Public Property PrecioCosto As Decimal
    Public Property PrecioVenta As String
End Class
