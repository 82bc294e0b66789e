''' <summary>
''' Transfer header from warehouse IdAlmacenOri to IdAlmacenDes with date, user, description and a
''' StatusType number; the nested Enumerator lets callers name those numbers.
''' </summary>
Public Class Traspaso
    Public Property Descripcion As String
    Public Property fecha As Date
    Public Property IdAlmacenDes As String
    Public Property IdAlmacenOri As String
    Public Property IdTraspaso As Long
    Public Property IdUsuario As String
    Public Property StatusType As Integer

    Public Class Enumerator
        Inherits Global.Entities.Enumerator
    End Class
End Class
