' Reads the first row of tblempresas into a Company, mapping columns by position, and returns it
' to the caller. Each call opens its own Conection and disposes it in Finally, together with the
' reader.
Imports Entities
Imports MySql.Data.MySqlClient

Public Class DALCompany

    Function searchAllofDefault(id As Integer) As Company
        Dim dr As MySqlDataReader = Nothing
        Dim Conn = New Conection()

        Dim retorno As New Company
        Try

            Dim adaptador As New MySqlDataAdapter
#Region "QUERY"
            Dim Sql As String
            Sql = " SELECT * FROM tblempresas "
#End Region
            Dim comando As New MySqlCommand
            With comando
                .Connection = Conn.conexion
                .CommandText = Sql
            End With
            adaptador.SelectCommand = comando
            dr = comando.ExecuteReader
            ' Only the first row is used. With no rows the returned Company stays empty rather
            ' than Nothing, while any exception yields Nothing.
            If dr.Read() Then
                retorno.IdEmpresa = dr.GetString(0)
                retorno.Nombre = dr.GetString(1)
                If Not dr.IsDBNull(2) Then retorno.NIT = dr.GetString(2)
                If Not dr.IsDBNull(3) Then retorno.Direccion = dr.GetString(3)
                If Not dr.IsDBNull(4) Then retorno.Telefono = dr.GetString(4)
                If Not dr.IsDBNull(5) Then retorno.www = dr.GetString(5)
                If Not dr.IsDBNull(6) Then retorno.email = dr.GetString(6)
                ' Ordinal 7 is skipped, and ordinal 8 holds binary data that is returned as Base64
                ' text.
                If Not dr.IsDBNull(8) Then retorno.Foto = Convert.ToBase64String(dr(8))

            End If
        Catch ex As Exception
            retorno = Nothing

        Finally
            If dr IsNot Nothing Then
                dr.Close()
                dr.Dispose()
            End If
            Conn.dispose()
        End Try
        Return retorno
    End Function
End Class
