''' <summary>
''' Customer and IdRegistro pair from tblclientediames, the table DALCLientes.Save fills with a
''' weekday number.
''' </summary>
Public Class ProgramacionCliente
    Public Property IdCliente As String
    Public Property IdRegistro As Long
End Class
