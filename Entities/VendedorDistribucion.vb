''' <summary>
''' Seller contact record with branch but no warehouse id.
''' </summary>
Public Class VendedorDistribucion
    Public Property direccion As String
    Public Property email As String
    Public Property idSucursal As String
    Public Property idVendedor As String
    Public Property nombre As String
    Public Property referencia As String
    Public Property telefono As String
End Class
