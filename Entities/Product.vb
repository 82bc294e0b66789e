''' <summary>
''' Catalog product with two descriptions, group, subgroup, unit, photo, cost and sale prices and a
''' disponibilidad figure; Costo is Double while the two prices are Decimal.
''' </summary>
Public Class Product
    Public Property Costo As Double
    Public Property descripcion As String
    Public Property descripcion2 As String
    Public Property disponibilidad As Decimal
    Public Property estado As Integer
    Public Property Foto As String
    Public Property IdGrupo As String
    Public Property IdMedida As String
    Public Property IdProducto As String
    Public Property IdSubGrupo As String
    Public Property precioCosto As Decimal
    Public Property precioVenta As Decimal
End Class
