''' <summary>
''' Group id with a description and a numeric estado flag.
''' </summary>
Public Class GrupoLocal
    Public Property descripcion As String
    Public Property estado As Integer
    Public Property IdGrupo As String
End Class
