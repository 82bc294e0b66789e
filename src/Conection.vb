Imports MySql.Data.MySqlClient
''' <summary>
''' One MySQL connection per instance, opened when conexion is first read. The connection string
''' comes from the environment variable DAL_CONNECTION_STRING.
''' </summary>
Public Class Conection
    Implements IDisposable

    Private cn As MySqlConnection

    Public ReadOnly Property conexion As MySqlConnection
        Get
            If cn Is Nothing Then
                cn = New MySqlConnection(Environment.GetEnvironmentVariable("DAL_CONNECTION_STRING"))
                cn.Open()
            End If
            Return cn
        End Get
    End Property

    Public Sub dispose() Implements IDisposable.Dispose
        If cn IsNot Nothing Then cn.Dispose()
        cn = Nothing
    End Sub
End Class
