''' <summary>
''' Plain data holder pairing a product's id, name and price with a sold quantity.
''' </summary>
Public Class CantVentas
    Public Property Cantidad As Integer
    Public Property IdProducto As String
    Public Property NombreProduct As String
    Public Property PrecioProduct As Decimal
End Class
