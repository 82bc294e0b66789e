''' <summary>
''' Transfer line with Cantidad and Recibido as Double for one product under IdTraspaso.
''' </summary>
Public Class DetailTraspaso
    Public Property Cantidad As Double
    Public Property IdDetTraspaso As Integer
    Public Property IdProducto As String
    Public Property IdTraspaso As Integer
    Public Property Recibido As Double
End Class
