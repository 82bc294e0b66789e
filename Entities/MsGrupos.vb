''' <summary>
''' Group row; in tests DALMsGrupos.ListAll keeps an Estado 2 row and drops an Estado 1 row.
''' </summary>
Public Class MsGrupos
    Public Property Descripcion As String
    Public Property Estado As Integer
    Public Property IdGrupo As String
    Public Property IdRegistro As Integer
End Class
