''' <summary>
''' Process log row of user, company, IpHost and description; DALLogProceso.Save fills IdFecha on
''' the stored row.
''' </summary>
Public Class LogProceso
    Public Property Descripcion As String
    Public Property IdEmpresa As String
    Public Property IdRegistro As Integer
    Public Property IdUsuario As String
    Public Property IpHost As String
End Class
