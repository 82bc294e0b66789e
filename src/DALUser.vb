' Reads users from tblusuarios: one by IdUsuario, all of them, or one matching both IdUsuario and
' clave. Every method maps the same six columns by position into a User. NULL columns are skipped,
' so their properties keep the defaults of a new User. Each method turns any exception into a
' Nothing result.
Option Strict On
Imports System.Data.SqlClient
Imports Entities
Imports MySql.Data.MySqlClient

Public Class DALUser

    
    ''' <summary>
    ''' Returns Nothing when no user has the id and also when the query fails, so the two cases look
    ''' the same to the caller.
    ''' </summary>
    Public Function SearchById(ByVal id As String) As User
        Dim conexion As New Conection
        Try
            Dim da As New MySqlDataAdapter
            Dim sql As String
            Dim Be As New Entities.User
            sql = " SELECT IdUsuario,IdSucursal,nombre,clave,nivel,estado FROM tblusuarios where IdUsuario = @id"
            Dim cmd As New MySqlCommand
            cmd.Connection = conexion.conexion
            cmd.CommandText = sql
            cmd.Parameters.AddWithValue("@id", id)
            da.SelectCommand = cmd
            Dim dr As MySqlDataReader = cmd.ExecuteReader
            ' Positions follow the SELECT list; IdUsuario is the only column read without an
            ' IsDBNull check, and estado at position 5 is read as Int32.
            If dr.Read() Then
                'User.IdUsuario,IdSucursal,nombre,clave,nivel,estado
                Be.IdUsuario = dr.GetString(0)
                If Not dr.IsDBNull(1) Then
                    Be.IdSucursal = dr.GetString(1)
                End If
                If Not dr.IsDBNull(2) Then
                    Be.nombre = dr.GetString(2)
                End If
                If Not dr.IsDBNull(3) Then
                    Be.clave = dr.GetString(3)
                End If
                If Not dr.IsDBNull(4) Then
                    Be.nivel = dr.GetString(4)
                End If
                If Not dr.IsDBNull(5) Then
                    Be.estado = dr.GetInt32(5)
                End If
            Else
                Return Nothing
            End If
            ' The reader is closed and the connection disposed once the row is mapped. Finally
            ' disposes the connection again and also covers the early Return Nothing.
            dr.Close()
            conexion.dispose()
            Return Be
        Catch ex As Exception
            Return Nothing
        Finally
            conexion.dispose()
        End Try

    End Function

    ''' <summary>
    ''' Has no WHERE clause, so every user comes back, clave included. An empty table gives an empty
    ''' list and a failure gives Nothing.
    ''' </summary>
    Public Function listUsuarios() As List(Of User)
        Try
            Dim conexion As New Conection
            Dim da As New MySqlDataAdapter
            Dim sql As String
            Dim list As New List(Of User)
            sql = " SELECT IdUsuario,IdSucursal,nombre,clave,nivel,estado FROM tblusuarios "
            Dim cmd As New MySqlCommand
            cmd.Connection = conexion.conexion
            cmd.CommandText = sql
            da.SelectCommand = cmd
            Dim dr As MySqlDataReader = cmd.ExecuteReader
            ' Each pass of the loop builds a separate User for the current row.
            While dr.Read
                Dim Be As New User
                'User.IdUsuario,IdSucursal,nombre,clave,nivel,estado
                Be.IdUsuario = dr.GetString(0)
                If Not dr.IsDBNull(1) Then
                    Be.IdSucursal = dr.GetString(1)
                End If
                If Not dr.IsDBNull(2) Then
                    Be.nombre = dr.GetString(2)
                End If
                If Not dr.IsDBNull(3) Then
                    Be.clave = dr.GetString(3)
                End If
                If Not dr.IsDBNull(4) Then
                    Be.nivel = dr.GetString(4)
                End If
                If Not dr.IsDBNull(5) Then
                    Be.estado = dr.GetInt32(5)
                End If
                list.Add(Be)
            End While
            dr.Close()
            conexion.dispose()
            Return list
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' The database compares pass as given against the stored clave, and the returned User carries
    ''' that clave too. Nothing covers a wrong pair, an unknown id and a database error alike.
    ''' </summary>
    Public Function SearchByIdandPass(ByVal id As String, ByVal pass As String) As User
        Dim conexion As New Conection
        Try
            Dim da As New MySqlDataAdapter
            Dim sql As String
            Dim Be As New Entities.User
            sql = " SELECT IdUsuario,IdSucursal,nombre,clave,nivel,estado FROM tblusuarios where IdUsuario = @id and clave = @pass"
            Dim cmd As New MySqlCommand
            cmd.Connection = conexion.conexion
            cmd.CommandText = sql
            cmd.Parameters.AddWithValue("@id", id)
            cmd.Parameters.AddWithValue("@pass", pass)
            da.SelectCommand = cmd
            Dim dr As MySqlDataReader = cmd.ExecuteReader
            If dr.Read() Then
                'User.IdUsuario,IdSucursal,nombre,clave,nivel,estado
                Be.IdUsuario = dr.GetString(0)
                If Not dr.IsDBNull(1) Then
                    Be.IdSucursal = dr.GetString(1)
                End If
                If Not dr.IsDBNull(2) Then
                    Be.nombre = dr.GetString(2)
                End If
                If Not dr.IsDBNull(3) Then
                    Be.clave = dr.GetString(3)
                End If
                If Not dr.IsDBNull(4) Then
                    Be.nivel = dr.GetString(4)
                End If
                If Not dr.IsDBNull(5) Then
                    Be.estado = dr.GetInt32(5)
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
