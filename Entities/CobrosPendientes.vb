''' <summary>
''' One collection line within a cash session: idRegistro names the session, and
''' DALCobrosPendientes.Save writes it to tbldetcobrospendientes, storing descripcion in the detalle
''' column.
''' </summary>
Public Class CobrosPendientes
    Public Property descripcion As String
    Public Property estado As Integer
    Public Property fecha As Date
    Public Property idCliente As String
    Public Property idCobroPendiente As String
    Public Property idRegistro As Integer
    Public Property idTipo As String
    Public Property latitud As String
    Public Property longitud As String
    Public Property monto As Double
    Public Property nroDoc As Integer
    Public Property StatusType As Integer
End Class
