''' <summary>
''' General mobile setting: a Tipo and Descripcion with five text values Par1 to Par5 and an Estado,
''' read from tblparametrosgeneralesmovil.
''' </summary>
Public Class ParametrosGeneralesMovil
    Public Property Descripcion As String
    Public Property Estado As Integer
    Public Property IdParametroGeneral As Integer
    Public Property Par1 As String
    Public Property Par2 As String
    Public Property Par3 As String
    Public Property Par4 As String
    Public Property Par5 As String
    Public Property Tipo As String
End Class
