''' <summary>
''' Collector cash session: opened with apertura and saldoInicial, closed with cierre, cobrado,
''' saldoFinal and estado 2; DALMCobrosPendientes saves and finds it, with idRegistro as its text
''' key.
''' </summary>
Public Class MCobrosPendientes
    Public Property apertura As Date
    Public Property cierre As Date
    Public Property cobrado As Double
    Public Property descripcion As String
    Public Property estado As Integer
    Public Property fecha As Date
    Public Property idCobrador As String
    Public Property idRegistro As String
    Public Property imei As String
    Public Property recibido As Double
    Public Property saldoFinal As Double
    Public Property saldoInicial As Double
    Public Property StatusType As Integer
End Class
