''' <summary>
''' Record of NroAutorizacion, Llave, the FechaInicio to FechaLimite period, the NroInicial and
''' NroActual counters, and two Encabezado and two Pie text lines, scoped by IdEmpresa and
''' IdSucursal.
''' </summary>
Public Class Dosificacion
    Public Property Descripcion As String
    Public Property Encabezado1 As String
    Public Property Encabezado2 As String
    Public Property Estado As Long
    Public Property FechaInicio As Date
    Public Property FechaLimite As Date
    Public Property IdDosificacion As Long
    Public Property IdEmpresa As String
    Public Property IdSucursal As String
    Public Property Llave As String
    Public Property NroActual As Long
    Public Property NroAutorizacion As Long
    Public Property NroInicial As Long
    Public Property Pie1 As String
    Public Property Pie2 As String
End Class
