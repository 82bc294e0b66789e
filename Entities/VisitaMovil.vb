''' <summary>
''' Visit plan entry by code: group, city type, business type, route, zone, IdDia and Estado;
''' DALVisitaMovil.GetVisitaMovil returns it, or Nothing for an unknown code.
''' </summary>
Public Class VisitaMovil
    Public Property IdVisita As Integer
    Public Property IdCodigo As Integer
    Public Property Descripcion As String
    Public Property IdGrupo As String
    Public Property IdTipoCiudad As String
    Public Property IdTipoNegocio As Integer
    Public Property IdRuta As Integer
    Public Property IdZona As Integer
    Public Property IdDia As Integer
    Public Property Estado As Integer
End Class
