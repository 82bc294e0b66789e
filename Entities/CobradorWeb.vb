''' <summary>
''' Contact details (address, email, phone, reference, name) keyed by IdVendedor.
''' </summary>
Public Class CobradorWeb
    Public Property direccion As String
    Public Property email As String
    Public Property IdVendedor As String
    Public Property nombre As String
    Public Property referencia As String
    Public Property telefono As String
End Class
