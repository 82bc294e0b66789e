''' <summary>
''' Price table id and name; DALListaPrecio.listAll reads them from tbltipotabla.
''' </summary>
Public Class ListaPrecio
    Public Property descripcion As String
    Public Property estado As Integer
    Public Property idTabla As Integer
End Class
