''' <summary>
''' Code and description pair read by DALEstado.ListAll from tblestados.
''' </summary>
Public Class Estado
    Public Property Descripcion As String
    Public Property IdEstado As Long
End Class
