''' <summary>
''' Payment against sale IdVenta; DALPagoCliente.InsertPagoCliente writes it to tblpagoventa and
''' sets IdPago to the new row's key.
''' </summary>
Public Class PagoCliente
    Public Property Descripcion As String
    Public Property Estado As Integer
    Public Property Fecha As Date
    Public Property IdCodigo As String
    Public Property IdPago As Long
    Public Property IdUsuario As String
    Public Property IdVenta As Integer
    Public Property Monto As Double
    Public Property NroDoc As Integer
    Public Property Numero As Double
    Public Property TipoPago As String
End Class
