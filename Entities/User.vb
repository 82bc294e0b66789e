''' <summary>
''' Login user with clave, nivel, branch, estado and name.
''' </summary>
Public Class User
    Public Property clave As String
    Public Property estado As Integer
    Public Property IdSucursal As String
    Public Property IdUsuario As String
    Public Property nivel As String
    Public Property nombre As String
End Class
