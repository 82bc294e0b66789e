''' <summary>
''' Note type code and description; DALTipoNota.ListAll reads tbltiponota.
''' </summary>
Public Class TipoNota
    Public Property Descripcion As String
    Public Property IdTipo As String
End Class
