''' <summary>
''' Quantity on hand of one product in one warehouse, with its name.
''' </summary>
Public Class Stock
    Public Property IdAlmacen As String
    Public Property IdProducto As String
    Public Property nombre As String
    Public Property stock As Double
End Class
