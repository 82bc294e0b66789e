''' <summary>
''' Collector record with estado, IdGestion, branch, name and the imei of its device.
''' </summary>
Public Class Cobrador
    Public Property estado As Integer
    Public Property idCobrador As String
    Public Property idGestion As Integer
    Public Property idSucursal As String
    Public Property imei As String
    Public Property nombre As String
End Class
