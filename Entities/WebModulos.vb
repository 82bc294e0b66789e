''' <summary>
''' Web module id and name, read from tblwebmodulos.
''' </summary>
Public Class WebModulos
    Public Property IdWebModulos As Integer
    Public Property Nombre As String
End Class
