''' <summary>
''' Company profile; DALCompany.searchAllofDefault fills Foto with the Base64 text of the stored
''' logo bytes, e.g. bytes 1,2,3 give AQID.
''' </summary>
Public Class Company
    Public Property Direccion As String
    Public Property email As String
    Public Property Foto As String
    Public Property IdEmpresa As String
    Public Property NIT As String
    Public Property Nombre As String
    Public Property Telefono As String
    Public Property www As String
End Class
