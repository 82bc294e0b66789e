' Stores and reads device location points in tbluserpath. Save writes a point for a device user,
' and FindMaxId reports the highest point id. SearchByIdUser returns a seller's points in time
' order through the device-user link table.
Imports MySql.Data.MySqlClient
Imports Entities


Public Class DALUserPath
    ''' <summary>
    ''' The SQL is chosen from BEObj.StatusType, but only the Insert case builds and runs a command.
    ''' For any other status the method just creates and disposes a Conection. Exceptions are
    ''' rethrown, and the connection is disposed in Finally.
    ''' </summary>
    Sub Save(ByRef BEObj As UserPath)
        Dim sql As String = ""


        If BEObj.StatusType = Enumerator.StatusType.Insert Then
            sql = "INSERT INTO tbluserpath (idUserPath,idUsuarioImei,latitud,longitud,fecha) VALUES(null,{0}, @latitud, @longitud,'{3}')"

        ElseIf BEObj.StatusType = Enumerator.StatusType.Update Then
            sql = "UPDATE tblenviofood SET Estado= {0}  WHERE IdEnvio = {1}"
        ElseIf BEObj.StatusType = Enumerator.StatusType.Delete Then
            sql = "DELETE FROM Sale.PsOrder WHERE Id = @Id"
        End If

        Dim cn As New Conection

        Try
            Dim da As New MySqlDataAdapter
            Dim cmd As New MySqlCommand
            If BEObj.StatusType = Enumerator.StatusType.Insert Then

                ' String.Format fills {0} with idUsuarioImei and {3} with fecha in yyyy/MM/dd
                ' HH:mm form, which drops the seconds. The latitude and longitude arguments at
                ' positions 1 and 2 have no placeholder, because those values go in as the
                ' @latitud and @longitud parameters instead.
                Dim insertCmd As String = String.Format(
              sql, BEObj.idUsuarioImei, BEObj.latitud, BEObj.longitud, Format(BEObj.fecha, "yyyy/MM/dd HH:mm"))

                cmd.Connection = cn.conexion
                cmd.CommandText = insertCmd
                cmd.Parameters.AddWithValue("@latitud", BEObj.latitud)
                cmd.Parameters.AddWithValue("@longitud", BEObj.longitud)
                da.SelectCommand = cmd
                ' The status is reset to None before the insert runs, so it is already None even
                ' if the insert then throws.
                BEObj.StatusType = Enumerator.StatusType.None

                Dim dr As MySqlDataReader
                dr = cmd.ExecuteReader()
                dr.Dispose()
                dr.Close()
            End If


        Catch ex As Exception
            Throw
        Finally
            cn.dispose()
        End Try

    End Sub

    'Traer ultimo UserPath
    Function FindMaxId() As Long
        Try
            Dim cn As New Conection
            Dim da As New MySqlDataAdapter
            Dim _query As String

            ' MAX returns one row even for an empty table, and that row holds NULL. Reading it
            ' through GetInt32 then goes to the Catch, which returns 0.
            _query = " SELECT max(idUserPath) FROM tbluserpath "

            Dim cmd As New MySqlCommand
            cmd.Connection = cn.conexion
            cmd.CommandText = _query
            da.SelectCommand = cmd
            Dim dr As MySqlDataReader
            Dim registronumeros As Long = 0


            dr = cmd.ExecuteReader()

            If (dr.Read() = True) Then
                ' The value is read as a 32-bit integer and widened to Long.
                registronumeros = dr.GetInt32(0) 'registros
            Else
                Return registronumeros
            End If

            dr.Close()
            cn.dispose()

            Return registronumeros

        Catch ex As Exception

            Return 0
        End Try
    End Function

    Function SearchByIdUser(vendedorId As String) As List(Of UserPath)
        Try
            Dim cn As New Conection
            Dim da As New MySqlDataAdapter
            Dim _query As String
            Dim lista2 As New List(Of UserPath)

            ' up.* ties the ordinals below to tbluserpath's column order: id, device-user id,
            ' latitude, longitude and date. Rows are sorted by fecha in ascending order, so the
            ' list traces the path in time order.
            _query = " SELECT up.* FROM tbluserpath up inner join tblusuarioimei ui on ui.IdUsuarioImei = up.IdUsuarioImei inner join tblvendedores v on v.IdVendedor =ui.IdVendedor where v.IdVendedor=@vendedorId order by up.fecha "


            Dim cmd As New MySqlCommand
            cmd.Connection = cn.conexion
            cmd.CommandText = _query
            cmd.Parameters.AddWithValue("@vendedorId", vendedorId)
            da.SelectCommand = cmd
            Dim dr As MySqlDataReader


            dr = cmd.ExecuteReader()

            While (dr.Read() = True)

                Dim Item As New UserPath

                Item.idUserPath = dr.GetString(0)
                If (Not dr.IsDBNull(1)) Then Item.idUsuarioImei = dr.GetInt32(1)
                If (Not dr.IsDBNull(2)) Then Item.latitud = dr.GetString(2)
                If (Not dr.IsDBNull(3)) Then Item.longitud = dr.GetString(3)
                If (Not dr.IsDBNull(4)) Then Item.fecha = dr.GetDateTime(4)

                lista2.Add(Item)
            End While


            dr.Close()
            cn.dispose()

            Return lista2

        Catch ex As Exception

            Return Nothing
        End Try
    End Function


End Class
