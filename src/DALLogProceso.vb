' Appends one process log entry, taking the record, company, description, user and host from a
' LogProceso and letting the server stamp the time with Now(). Errors are swallowed, so logging
' never interrupts the caller.
Imports MySql.Data.MySqlClient
Imports Entities

Public Class DALLogProceso

    Sub Save(ByRef BEObj As [Entities].LogProceso)

        Dim sql As String
        sql = ""

        ' IdLog receives a literal NULL and IdFecha the server clock, so only five values come
        ' from the entity.
        sql = "INSERT INTO tbllogproceso (IdLog,IdRegistro,IdEmpresa,Descripcion,IdUsuario,IpHost,IdFecha)" &
                  "VALUES(NULL,@IdRegistro, @IdEmpresa, @Descripcion,@IdUsuario,@IpHost, Now())"
       
        Dim conexion As New Conection
        Dim reader As MySql.Data.MySqlClient.MySqlDataReader = Nothing
        Try

            Dim dataAdapter As New MySqlDataAdapter
            Dim cmd As MySqlCommand = New MySqlCommand

            cmd.Connection = conexion.conexion
            cmd.CommandText = sql
            cmd.Parameters.AddWithValue("@IdRegistro", BEObj.IdRegistro)
            cmd.Parameters.AddWithValue("@IdEmpresa", BEObj.IdEmpresa)
            cmd.Parameters.AddWithValue("@Descripcion", BEObj.Descripcion)
            cmd.Parameters.AddWithValue("@IdUsuario", BEObj.IdUsuario)
            cmd.Parameters.AddWithValue("@IpHost", BEObj.IpHost)

            dataAdapter.SelectCommand = cmd
            reader = cmd.ExecuteReader

        Catch ex As Exception

        Finally
            ' reader stays Nothing when ExecuteReader never returned, so this check keeps cleanup
            ' from failing after an early error.
            If reader IsNot Nothing Then
                reader.Dispose()
                reader.Close()
            End If

            conexion.dispose()
        End Try
    End Sub

End Class
