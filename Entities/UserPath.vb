''' <summary>
''' Location point (text coordinates and date) recorded for a user-imei assignment, with a
''' StatusType number.
''' </summary>
Public Class UserPath
    Public Property fecha As Date
    Public Property idUserPath As String
    Public Property idUsuarioImei As Integer
    Public Property latitud As String
    Public Property longitud As String
    Public Property StatusType As Integer
End Class
