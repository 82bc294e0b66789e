''' <summary>
''' Sale with an open balance in a collector's portfolio: amounts sold, paid, returned and owed,
''' plus customer, group (colegio) and seller names. DALPauroCobros.ListPedidoFood puts the
''' collector's name in nombreVendedor.
''' </summary>
Public Class PauroCobros
    Public Property colegio As String
    Public Property fechaVenta As Date
    Public Property idCliente As String
    Public Property idGrupoCliente As String
    Public Property idSucursal As String
    Public Property idVendedor As String
    Public Property idVenta As String
    Public Property montoDevuelto As Double
    Public Property montoPagado As Double
    Public Property montoSaldo As Double
    Public Property montoVenta As Double
    Public Property nombreCliente As String
    Public Property nombreVendedor As String
End Class
