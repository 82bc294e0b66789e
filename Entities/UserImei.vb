''' <summary>
''' Device imei assigned to a user between inicio and fin, with a text estado.
''' </summary>
Public Class UserImei
    Public Property estado As String
    Public Property fin As Date
    Public Property IdRegistro As String
    Public Property IdUsuario As String
    Public Property imei As String
    Public Property inicio As Date
End Class
