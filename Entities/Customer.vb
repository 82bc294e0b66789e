''' <summary>
''' Delivery customer with three phone slots and text coordinates; DALCustomer.ListCustomers fills
''' it from tblclientefood for a list of ids.
''' </summary>
Public Class Customer
    Public Property correo As String
    Public Property Direccion As String
    Public Property Entre As String
    Public Property IdCliente As String
    Public Property latitud As String
    Public Property longitud As String
    Public Property nombre As String
    Public Property Referencia As String
    Public Property telefono1 As String
    Public Property telefono2 As String
    Public Property telefono3 As String
End Class
