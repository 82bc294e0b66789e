''' <summary>
''' Carrier contact record: name, address, phone, reference and Estado under IdTransportista.
''' </summary>
Public Class Transportista
    Public Property Direccion As String
    Public Property Estado As Integer
    Public Property IdTransportista As String
    Public Property Nombre As String
    Public Property Referencia As String
    Public Property Telefono As String
End Class
