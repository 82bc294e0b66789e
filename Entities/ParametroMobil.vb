''' <summary>
''' Links a user id and a seller id to a device Imei.
''' </summary>
Public Class ParametroMobil
    Public Property IdUsuario As String
    Public Property IdVendedor As String
    Public Property Imei As String
End Class
