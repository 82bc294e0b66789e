''' <summary>
''' Purchase header holding MontoCompra, MontoPagado, Tc, NroDoc and the warehouse, branch, company,
''' customer and user ids. IdCompra is a Long, the same type DetailCompras uses for its IdCompra.
''' </summary>
Public Class Compras
    Public Property Descripcion As String
    Public Property Doc As String
    Public Property Estado As Integer
    Public Property IdAlmacen As String
    Public Property IdCliente As String
    Public Property IdCompra As Long
    Public Property IdEmpresa As String
    Public Property IdGestion As Integer
    Public Property IdSucursal As String
    Public Property IdTipoCompra As Integer
    Public Property IdUsuario As String
    Public Property MontoCompra As Decimal
    Public Property MontoPagado As Decimal
    Public Property NroDoc As Integer
    Public Property Tc As Decimal
End Class
