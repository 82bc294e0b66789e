''' <summary>
''' Customer record with email, numeric estado, branch and group ids; DALCliente.SearchById fills it
''' from tblclientes.
''' </summary>
Public Class Cliente
    Public Property email As String
    Public Property estado As Integer
    Public Property idCliente As String
    Public Property idGrupoCliente As String
    Public Property idSucursal As String
    Public Property nombre As String
End Class
