''' <summary>
''' Customer group id and description; DALGrupoCliente.ListAll reads tblgrupoclientes.
''' </summary>
Public Class GrupoCliente
    Public Property descripcion As String
    Public Property IdGrupoCliente As String
End Class
