' Reads and updates rows of tbldosificaciones tied to a mobile device over MySQL.
' UpdateDosificacion sends the entity's id and current number to the ACTUALIZAR_DOSIFICACIONMOVIL
' procedure. searchAllofDefault loads the record linked to a device's Imei through an active row
' of tblparametromobil. Each method creates its own Conection and releases reader and connection
' in Finally.
Option Strict On
Imports Entities
Imports MySql.Data.MySqlClient

Public Class DALDosificacion

    Public Sub UpdateDosificacion(ByRef BEObj As Dosificacion)
        Dim sql As String = ""
       
        ' String.Format places IdDosificacion and NroActual into the CALL text, e.g. ids 4 and 120
        ' give CALL ACTUALIZAR_DOSIFICACIONMOVIL(4,120); BEObj itself is not changed.
        sql = "CALL ACTUALIZAR_DOSIFICACIONMOVIL({0},{1})"
        
        Dim conexion As New Conection
        Dim dr As MySqlDataReader
        Try
            Dim da As New MySqlDataAdapter
            Dim cmd As New MySqlCommand

            Dim strcmd As String = String.Format(sql, BEObj.IdDosificacion, BEObj.NroActual)
            cmd.Connection = conexion.conexion
            cmd.CommandText = strcmd
            da.SelectCommand = cmd
            dr = cmd.ExecuteReader

        Catch ex As Exception
            Throw ex
        Finally
            ' dr is still Nothing when the failure happens before ExecuteReader returns, so this
            ' guard keeps Finally from throwing on top of the original error.
            If dr IsNot Nothing Then
                dr.Dispose()
                dr.Close()
            End If
            conexion.dispose()
        End Try

    End Sub

    
    ''' <summary>
    ''' The id argument is matched, after Trim, against p.Imei. Only rows whose parameter record has
    ''' estado = 1 qualify, and only the first matching row is read.
    ''' </summary>
    Public Function searchAllofDefault(ByVal id As String) As Dosificacion
        Dim conexion As New Conection
        Dim Be As New Entities.Dosificacion
        Dim dr As MySqlDataReader

        Try
            Dim da As New MySqlDataAdapter
            Dim sql As String
            sql = " SELECT d.* FROM tbldosificaciones d" & _
                   " inner join tblparametromobil p on p.IdDosificacion = d.IdDosificacion" & _
                   " where p.estado =1 and p.Imei = @imei"

            Dim cmd As New MySqlCommand
            cmd.Connection = conexion.conexion
            cmd.CommandText = sql
            cmd.Parameters.AddWithValue("@imei", id.Trim())
            da.SelectCommand = cmd
            dr = cmd.ExecuteReader
            ' Positions follow the column list in the comment below, from IdDosificacion at 0 to
            ' Estado at 14.
            If dr.Read() Then
                'd.IdDosificacion,d.IdEmpresa,d.IdSucursal,d.Descripcion,d.NroAutorizacion,d.NroInicial,d.NroActual,d.FechaInicio,d.FechaLimite,d.Llave,d.Encabezado1,d.Encabezado2,d.Pie1,d.Pie2,d.Estado
                Be.IdDosificacion = dr.GetInt64(0)
                Be.IdEmpresa = dr.GetString(1)

                ' Each nullable column from here on is tested with IsDBNull; when NULL, the
                ' property keeps the default the new entity gave it.
                If Not dr.IsDBNull(2) Then
                    Be.IdSucursal = dr.GetString(2)
                End If
                If Not dr.IsDBNull(3) Then
                    Be.Descripcion = dr.GetString(3)
                End If

                If Not dr.IsDBNull(4) Then
                    Be.NroAutorizacion = dr.GetInt64(4)
                End If

                If Not dr.IsDBNull(5) Then
                    Be.NroInicial = dr.GetInt64(5)
                End If
                If Not dr.IsDBNull(6) Then
                    Be.NroActual = dr.GetInt64(6)
                End If

                If Not dr.IsDBNull(7) Then
                    Be.FechaInicio = dr.GetDateTime(7)
                End If
                If Not dr.IsDBNull(8) Then
                    Be.FechaLimite = dr.GetDateTime(8)
                End If

                If Not dr.IsDBNull(9) Then
                    Be.Llave = dr.GetString(9)
                End If

                If Not dr.IsDBNull(10) Then
                    Be.Encabezado1 = dr.GetString(10)
                End If
                If Not dr.IsDBNull(11) Then
                    Be.Encabezado2 = dr.GetString(11)
                End If
                If Not dr.IsDBNull(12) Then
                    Be.Pie1 = dr.GetString(12)
                End If
                If Not dr.IsDBNull(13) Then
                    Be.Pie2 = dr.GetString(13)
                End If
                If Not dr.IsDBNull(14) Then
                    Be.Estado = dr.GetInt64(14)
                End If
            End If
        Catch ex As Exception
            Be = Nothing
        Finally
            If dr IsNot Nothing Then
                dr.Close()
                dr.Dispose()
            End If
            conexion.dispose()
        End Try


        ' With no matching row this still returns the freshly created, empty Dosificacion rather
        ' than Nothing. Nothing comes back only after an exception, which is swallowed above.
        Return Be
    End Function

End Class
