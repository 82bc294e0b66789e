Imports MySql.Data.MySqlClient
Imports Entities
Imports System.Data.SqlClient

''' <summary>
''' Looks up one client row in tblclientes by its id and maps it onto a Cliente, copying only
''' non-null columns and returning Nothing when no row matches or an exception is raised.
''' </summary>
Public Class DALCliente

    'SELECCIONAR CLIENTE
    Function SearchById(idCliente As String) As Cliente
        Dim cn As New Conection
        Try
            Dim da As New MySqlDataAdapter
            Dim _query As String
            Dim BECliente As New Cliente

            _query = " SELECT idCliente, nombre, email, estado, idGrupoCliente,idSucursal FROM tblclientes where idCliente = @idCliente ;"


            Dim cmd As New MySqlCommand
            cmd.Connection = cn.conexion
            cmd.CommandText = _query
            ' The id is bound as a parameter rather than concatenated into the query text.
            cmd.Parameters.AddWithValue("@idCliente", idCliente)
            da.SelectCommand = cmd
            Dim dr As MySqlDataReader


            dr = cmd.ExecuteReader()

            ' Only the first matching row is read; any further rows are ignored.
            If (dr.Read() = True) Then
                ' Column 0 is read without a null check, so a found client always gets idCliente
                ' set.
                BECliente.idCliente = dr.GetString(0)
                If (Not dr.IsDBNull(1)) Then BECliente.nombre = dr.GetString(1)
                If (Not dr.IsDBNull(2)) Then BECliente.email = dr.GetString(2)
                If (Not dr.IsDBNull(3)) Then BECliente.estado = dr.GetInt32(3)
                If (Not dr.IsDBNull(4)) Then BECliente.idGrupoCliente = dr.GetString(4)
                If (Not dr.IsDBNull(5)) Then BECliente.idSucursal = dr.GetString(5)
            Else
                ' The Finally block still runs on this early return, so the connection is
                ' disposed.
                Return Nothing
            End If

            dr.Close()
            cn.dispose()

            Return BECliente

        Catch ex As Exception
            ' Any failure while connecting or reading also yields Nothing, the same result as a
            ' missing client.
            Return Nothing
        Finally
            cn.dispose()
        End Try
    End Function

End Class
