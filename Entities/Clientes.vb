''' <summary>
''' Customer row read and written by DALCLientes and DALCLientesDistribucion: identity, contact
''' data, text coordinates and price table id. StatusType holds an Enumerator.StatusType number that
''' Save methods check and then reset.
''' </summary>
Public Class Clientes
    Public Property direccion As String
    Public Property IdCliente As String
    Public Property IdGrupoCliente As String
    Public Property IdSucursal As String
    Public Property IdTablaPrecio As Integer
    Public Property IdTipoCliente As String
    Public Property Latitud As String
    Public Property Longitud As String
    Public Property nit As String
    Public Property nombre As String
    Public Property StatusType As Integer
    Public Property telefono As String

    ''' <summary>
    ''' Lets callers write Clientes.Enumerator.StatusType.Add, reusing the shared enum numbers.
    ''' </summary>
    Public Class Enumerator
        Inherits Global.Entities.Enumerator
    End Class
End Class
