''' <summary>
''' Proforma header: customer, seller, warehouse, user, Fecha and Valido dates, Monto with Anticipo
''' and Saldo, Tc and Descargo. NroDoc is nullable, so a header can hold no document number;
''' StatusType holds an Enumerator.StatusType number.
''' </summary>
Public Class Proformas
    Public Property Anticipo As Decimal
    Public Property Descargo As String
    Public Property Descripcion As String
    Public Property Fecha As Date
    Public Property IdAlmacen As String
    Public Property IdCliente As String
    Public Property IdEmpresa As String
    Public Property IdProforma As Long
    Public Property IdSucursal As String
    Public Property IdUsuario As String
    Public Property IdVendedor As String
    Public Property Monto As Decimal
    Public Property NroDoc As Integer?
    Public Property Saldo As Decimal
    Public Property StatusType As Integer
    Public Property Tc As Decimal
    Public Property Valido As Date
End Class
