''' <summary>
''' Product line with quantity, price and SubTotal, tied to an IdFactura and IdDosificacion within a
''' company and branch.
''' </summary>
Public Class DetFacturaLocal
    Public Property Cantidad As Decimal
    Public Property IdDetFactura As Integer
    Public Property IdDosificacion As Integer
    Public Property IdEmpresa As String
    Public Property IdFactura As Integer
    Public Property IdProducto As String
    Public Property IdSucursal As String
    Public Property Precio As Decimal
    Public Property SubTotal As Decimal
End Class
