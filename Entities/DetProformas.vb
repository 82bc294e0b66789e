''' <summary>
''' Proforma line for a product tracking Enviado, Recibido and their Diferencia beside price,
''' Descuento and SubTotal.
''' </summary>
Public Class DetProformas
    Public Property Descuento As Decimal
    Public Property Diferencia As Decimal
    Public Property Enviado As Decimal
    Public Property IdProducto As String
    Public Property IdProforma As Integer
    Public Property Precio As Decimal
    Public Property Recibido As Decimal
    Public Property StatusType As Integer
    Public Property SubTotal As Decimal
End Class
