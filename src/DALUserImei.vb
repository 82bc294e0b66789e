' Looks up the registration that ties a device imei to a user in tblusuarioimei and maps its six
' columns into a UserImei.
Option Strict On
Imports System.Data.SqlClient
Imports Entities
Imports MySql.Data.MySqlClient

Public Class DALUserImei

   
    ''' <summary>
    ''' Only the first row with the given imei is read; no match and any exception both give
    ''' Nothing.
    ''' </summary>
    Public Function SearchById(ByVal imei As String) As UserImei
        Dim conexion As New Conection
        Try
            Dim da As New MySqlDataAdapter
            Dim sql As String
            Dim Be As New Entities.UserImei
            sql = " SELECT IdRegistro,IdUsuario,imei,inicio,fin,estado FROM tblusuarioimei where imei = @imei"
            Dim cmd As New MySqlCommand
            cmd.Connection = conexion.conexion
            cmd.CommandText = sql
            cmd.Parameters.AddWithValue("@imei", imei)
            da.SelectCommand = cmd
            Dim dr As MySqlDataReader = cmd.ExecuteReader
            If dr.Read() Then
                'UserImei.IdRegistro,IdUsuario,imei,inicio,fin,estado
                Be.IdRegistro = dr.GetString(0)
                If Not dr.IsDBNull(1) Then
                    Be.IdUsuario = dr.GetString(1)
                End If
                If Not dr.IsDBNull(2) Then
                    Be.imei = dr.GetString(2)
                End If
                If Not dr.IsDBNull(3) Then
                    ' inicio and fin keep the entity's defaults when their columns are NULL.
                    Be.inicio = dr.GetDateTime(3)
                End If
                If Not dr.IsDBNull(4) Then
                    Be.fin = dr.GetDateTime(4)
                End If
                If Not dr.IsDBNull(5) Then
                    ' estado is read as an integer and stored as text, e.g. 1 becomes "1".
                    Be.estado = CType(dr.GetInt32(5), String)
                End If
            Else
                Return Nothing
            End If
            dr.Close()
            conexion.dispose()
            Return Be
        Catch ex As Exception
            Return Nothing
        Finally
            conexion.dispose()
        End Try

    End Function
   
End Class
