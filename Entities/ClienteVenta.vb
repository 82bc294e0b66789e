''' <summary>
''' Tax id and name pair, filled by DALCLienteVenta.searchByNit from tblclientesfactura.
''' </summary>
Public Class ClienteVenta
    Public Property nit As String
    Public Property nombre As String
End Class
