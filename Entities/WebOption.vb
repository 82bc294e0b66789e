''' <summary>
''' Web menu entry with its url under module IdWebModulo, plus a numeric estado.
''' </summary>
Public Class WebOption
    Public Property estado As Integer
    Public Property IdWebModulo As Integer
    Public Property IdWebOpcion As Integer
    Public Property nombre As String
    Public Property url As String
End Class
