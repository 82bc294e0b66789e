''' <summary>
''' Photo row for a product under its own Long Id, with description and estado.
''' </summary>
Public Class ProductoFoto
    Public Property Descripcion As String
    Public Property Estado As Integer
    Public Property Foto As String
    Public Property Id As Long
    Public Property IdProducto As String
End Class
