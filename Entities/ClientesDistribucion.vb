''' <summary>
''' Fuller customer row for distribution work, adding zone, route, business, city type, contact,
''' tipo and invoice name to the Clientes fields; DALCLientesDistribucion reads and writes it. After
''' a successful Save its StatusType is reset.
''' </summary>
Public Class ClientesDistribucion
    Public Property contacto As String
    Public Property direccion As String
    Public Property IdCliente As String
    Public Property IdGrupoCliente As String
    Public Property IdNegocio As Integer
    Public Property IdRuta As Integer
    Public Property IdSucursal As String
    Public Property IdTipoCiudad As String
    Public Property IdTipoCliente As String
    Public Property IdZona As Integer
    Public Property Latitud As String
    Public Property Longitud As String
    Public Property nit As String
    Public Property nombre As String
    Public Property NombreNit As String
    Public Property StatusType As Integer
    Public Property telefono As String
    Public Property tipo As Integer

    ''' <summary>
    ''' Lets callers name statuses as ClientesDistribucion.Enumerator.StatusType, e.g. Add (1)
    ''' before a save and Nothing (0) after it.
    ''' </summary>
    Public Class Enumerator
        Inherits Global.Entities.Enumerator
    End Class
End Class
