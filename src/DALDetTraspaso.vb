' Data access for stock transfers: it records transfer detail lines and consolidates a transfer,
' both through stored procedures invoked with CALL statements, and reads a transfer's detail lines
' back from tbldettraspasoeditorial. Each method creates its own Conection; the write methods let
' exceptions reach the caller, while the read returns Nothing on failure.
Imports Entities
Imports MySql.Data.MySqlClient
Public Class DALDetTraspaso
    ''' <summary>
    ''' Only the Edit status runs a command. It calls CONSOLIDARTRASPASOEDITORIAL with the transfer
    ''' id and user id, and any exception reaches the caller.
    ''' </summary>
    Public Sub Save(ByRef BEObj As Traspaso)
        Dim sqlquery_ As String = ""
        If BEObj.StatusType = Traspaso.Enumerator.StatusType.Add Then

            sqlquery_ = "INSERT INTO tblpedidofood (IdPedido,IdTipo,IdCliente,IdVendedor,Nit,Nombre,Descripcion,Fecha,Monto,Estado,IdUsuario,IdFecha)" +
                      "VALUES(null,1, null, null,'{0}', '{1}', '{2}', Now(), {3}, 1,'DEMO',Now() )"

        ElseIf BEObj.StatusType = Traspaso.Enumerator.StatusType.Edit Then
            sqlquery_ = "CALL CONSOLIDARTRASPASOEDITORIAL(@IdTraspaso,@IdUsuario) "

        ElseIf BEObj.StatusType = Traspaso.Enumerator.StatusType.Delete Then
            sqlquery_ = "DELETE FROM Sale.PsOrder WHERE Id = @Id"
        End If
        Dim conection = New Conection()

        Try

            Dim dataAdapter As MySqlDataAdapter = New MySqlDataAdapter()

            Dim cmd As MySqlCommand = New MySqlCommand
            Dim dr As MySqlDataReader
            If BEObj.StatusType = Traspaso.Enumerator.StatusType.Edit Then

                cmd.Connection = conection.conexion
                cmd.CommandText = sqlquery_
                cmd.Parameters.AddWithValue("@IdTraspaso", BEObj.IdTraspaso)
                cmd.Parameters.AddWithValue("@IdUsuario", BEObj.IdUsuario)

                dataAdapter.SelectCommand = cmd

                ' StatusType is cleared before the call, so a failed consolidation still leaves it
                ' at Nothing when the exception reaches the caller.
                BEObj.StatusType = Traspaso.Enumerator.StatusType.Nothing

                dr = cmd.ExecuteReader

                dr.Dispose()
                dr.Close()
            End If


        Catch ex As Exception
            Throw
        Finally
            conection.dispose()

        End Try
    End Sub

    Public Sub InsertDetTraspasoEditorial(ByRef BEObjTras As Traspaso, ByRef BEObj As DetailTraspaso, ByRef BEObjUser As Company)
        Dim sqlquery_ As String = ""

        sqlquery_ = "CALL INSERTAR_DETTRASPASOEDITORIAL(@IdTraspaso,@IdAlmacenOri,@IdProducto,@Cantidad,@IdAlmacenDes,@IdEmpresa,@Valor,@Usuario)"


        Dim conection = New Conection()
        Try
            Dim dataAdapter As MySqlDataAdapter = New MySqlDataAdapter()
            Dim cmd As MySqlCommand = New MySqlCommand
            Dim dr As MySqlDataReader
            cmd.Connection = conection.conexion
            cmd.CommandText = sqlquery_
            cmd.Parameters.AddWithValue("@IdTraspaso", BEObjTras.IdTraspaso)
            cmd.Parameters.AddWithValue("@IdAlmacenOri", BEObjTras.IdAlmacenOri)
            cmd.Parameters.AddWithValue("@IdProducto", BEObj.IdProducto)
            cmd.Parameters.AddWithValue("@Cantidad", BEObj.Cantidad)
            cmd.Parameters.AddWithValue("@IdAlmacenDes", BEObjTras.IdAlmacenDes)
            cmd.Parameters.AddWithValue("@IdEmpresa", BEObjUser.IdEmpresa)
            cmd.Parameters.AddWithValue("@Valor", 0)
            cmd.Parameters.AddWithValue("@Usuario", "DEMO")
            dataAdapter.SelectCommand = cmd

            ' The procedure runs through ExecuteReader and the reader is closed at once; no result
            ' it returns is read.
            dr = cmd.ExecuteReader
            dr.Dispose()
            dr.Close()
        Catch ex As Exception
            Throw ex
        Finally
            conection.dispose()

        End Try
    End Sub

    ''' <summary>
    ''' Returns the detail lines of one transfer; an id with no lines gives an empty list and any
    ''' exception gives Nothing.
    ''' </summary>
    Public Function ListByIdTraspaso(ByVal IdTraspaso As Int64) As List(Of DetailTraspaso)
        Try

            Dim conection As Conection = New Conection()
            Dim dataAdapter As MySqlDataAdapter = New MySqlDataAdapter()
            Dim sqlquery_ As String
            Dim BEDetTras As List(Of DetailTraspaso) = New List(Of DetailTraspaso)

            sqlquery_ = "  SELECT t.IdDetTraspaso,t.IdTraspaso,t.IdProducto,t.Cantidad,t.Recibido from tbldettraspasoeditorial t where  t.IdTraspaso = " + CStr(IdTraspaso)


            Dim cmd As MySqlCommand = New MySqlCommand
            Dim dr As MySqlDataReader

            cmd.Connection = conection.conexion
            cmd.CommandText = sqlquery_
            dataAdapter.SelectCommand = cmd
            dr = cmd.ExecuteReader

            While dr.Read

                Dim BEDetTra As DetailTraspaso = New DetailTraspaso

                ' IdDetTraspaso is read without a null check, while Cantidad and Recibido are read
                ' as Double and keep their defaults when NULL.
                BEDetTra.IdDetTraspaso = dr.GetInt32(0)

                If (Not dr.IsDBNull(1)) Then
                    BEDetTra.IdTraspaso = dr.GetInt32(1)
                End If
                If (Not dr.IsDBNull(2)) Then
                    BEDetTra.IdProducto = dr.GetString(2)
                End If
                If (Not dr.IsDBNull(3)) Then
                    BEDetTra.Cantidad = dr.GetDouble(3)
                End If
                If (Not dr.IsDBNull(4)) Then
                    BEDetTra.Recibido = dr.GetDouble(4)
                End If

                BEDetTras.Add(BEDetTra)
            End While

            dr.Dispose()
            dr.Close()
            conection.dispose()
            Return BEDetTras
        Catch ex As Exception
            Return Nothing
        End Try
    End Function




End Class
