''' <summary>
''' Screen option paired with its screen's description, from tblopcionespantallamovil and
''' tblpantallamovil.
''' </summary>
Public Class OpcionMovil
    Public Property DescOpcion As String
    Public Property DescPantalla As String
    Public Property IdOpcion As Integer
    Public Property IdPantalla As Integer
End Class
