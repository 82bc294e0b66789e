' Persists and lists Traspaso records against MySQL. Save consolidates an existing record through
' the CONSOLIDARTRASPASOEDITORIAL procedure. InsertTraspasoEditorial creates one through
' INSERTAR_TRASPASOEDITORIAL and writes the generated id back into the passed object.
' ListByAlmacen returns the records with Estado 1 whose destination is a given IdAlmacen. Every
' method opens its own Conection and disposes it in Finally.
Imports Entities
Imports MySql.Data.MySqlClient

Public Class DALTraspaso


    ''' <summary>
    ''' Only the Update status runs a statement here. Any exception is rethrown, and the connection
    ''' is disposed in Finally either way.
    ''' </summary>
    Public Sub Save(ByRef BEObj As Traspaso)
        Dim sql As String = ""
        ' A status other than Insert, Update or Delete leaves sql empty, and together with the
        ' Update guard below nothing is executed for it.
        Select Case BEObj.StatusType
            Case Entities.Enumerator.StatusType.Insert ' 1
                sql = "INSERT INTO tblpedidofood (IdPedido,IdTipo,IdCliente,IdVendedor,Nit,Nombre,Descripcion,Fecha,Monto,Estado,IdUsuario,IdFecha)VALUES(null,1, null, null,'{0}', '{1}', '{2}', Now(), {3}, 1,'DEMO',Now() )"
            Case Entities.Enumerator.StatusType.Update 'Editar
                sql = "CALL CONSOLIDARTRASPASOEDITORIAL(@IdTraspaso,@IdUsuario) "
            Case Entities.Enumerator.StatusType.Delete
                sql = "DELETE FROM Sale.PsOrder WHERE Id = @Id"
        End Select

        Dim oConection As New Conection
        Try
            Dim adapter As New MySqlDataAdapter
            Dim command As New MySqlCommand
            If BEObj.StatusType = Entities.Enumerator.StatusType.Update Then
                command.Connection = oConection.conexion
                command.CommandText = sql
                command.Parameters.AddWithValue("@IdTraspaso", BEObj.IdTraspaso)
                ' A Nothing IdUsuario is sent as an empty string, so the parameter always has a
                ' value.
                command.Parameters.AddWithValue("@IdUsuario", If(BEObj.IdUsuario, ""))
                adapter.SelectCommand = command
                ' StatusType is reset to NoAction before the procedure runs, so the caller's
                ' object shows NoAction even if the call below then throws.
                BEObj.StatusType = Entities.Enumerator.StatusType.NoAction
                ' The procedure is run through a reader whose rows are discarded; only its effects
                ' in the database matter.
                Dim dr As MySqlDataReader = command.ExecuteReader()
                dr.Dispose()
                dr.Close()
            End If
        Catch ex As Exception
            Throw
        Finally
            oConection.dispose()
        End Try

    End Sub
    ''' <summary>
    ''' As in Save, exceptions from this call are rethrown to the caller after the connection is
    ''' closed in Finally.
    ''' </summary>
    Public Sub InsertTraspasoEditorial(ByRef BEObj As Traspaso, ByRef BEObjUser As Company)
        Dim oConection As New Conection
        Dim cmd As New MySqlCommand
        Try
            Dim adapter As New MySqlDataAdapter
            cmd.Connection = oConection.conexion
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "INSERTAR_TRASPASOEDITORIAL"
            cmd.Parameters.AddWithValue("_IDTRASPASO", BEObj.IdTraspaso)
            cmd.Parameters.AddWithValue("_IDALMACENO", BEObj.IdAlmacenOri)
            cmd.Parameters.AddWithValue("_IDALMACEND", BEObj.IdAlmacenDes)
            cmd.Parameters.AddWithValue("_DESCRIPCION", BEObj.Descripcion)
            ' The user is fixed to DEMO here rather than taken from BEObj.
            cmd.Parameters.AddWithValue("_IDUSUARIO", "DEMO")
            cmd.Parameters.AddWithValue("_IDEMPRESA", BEObjUser.IdEmpresa)
            ' _IDTRASPASO is InputOutput so the procedure can return the id it assigns; the
            ' direction must be set before ExecuteNonQuery.
            cmd.Parameters("_IDTRASPASO").Direction = ParameterDirection.InputOutput

            cmd.ExecuteNonQuery()
            ' CLng converts the returned id; a DBNull value here would raise an exception, which
            ' is then rethrown.
            BEObj.IdTraspaso = CLng(cmd.Parameters("_IDTRASPASO").Value)


        Catch ex As Exception
            Throw ex
        Finally
            cmd.Connection.Close()
            cmd.Connection.Dispose()
            oConection.dispose()
        End Try
    End Sub

    'TRASPASO LISTA POR ALMACEN
    Public Function ListByAlmacen(IdVendedor As String, IdAlmacen As String) As List(Of Traspaso)
        Dim dr As MySqlDataReader = Nothing
        Dim oConection As New Conection
        Dim listBEObj As New List(Of Traspaso)
        Try

            Dim adapter As New MySqlDataAdapter
            ' Only rows with Estado 1 whose IdAlmacenDes equals the given value are returned; the
            ' origin IdAlmacenOri is not filtered.
            Dim sql As String = "  SELECT t.IdTraspaso,t.IdAlmacenOri,t.IdAlmacenDes,t.fecha from tbltraspasoeditorial t where " & _
                " t.Estado =1 and t.IdAlmacenDes = @IdAlmacen"

            Dim command As New MySqlCommand
            command.Connection = oConection.conexion
            command.CommandText = sql
            ' A Nothing IdAlmacen becomes an empty string, which matches only rows whose
            ' IdAlmacenDes is empty.
            command.Parameters.AddWithValue("@IdAlmacen", If(IdAlmacen, ""))
            adapter.SelectCommand = command
            dr = command.ExecuteReader()
            While dr.Read

                Dim BEObj As New Traspaso
                BEObj.IdTraspaso = dr.GetInt32(0)
                If Not dr.IsDBNull(1) Then
                    BEObj.IdAlmacenOri = dr.GetString(1)
                End If

                If Not dr.IsDBNull(2) Then
                    BEObj.IdAlmacenDes = dr.GetString(2)
                End If

                If Not dr.IsDBNull(3) Then
                    BEObj.fecha = dr.GetDateTime(3)
                End If
                listBEObj.Add(BEObj)
            End While
        Catch ex As Exception
            ' Errors discard the partial list and return Nothing through the shared Return.
            listBEObj = Nothing
        Finally
            If dr IsNot Nothing Then
                dr.Dispose()
                dr.Close()
            End If
            oConection.dispose()
        End Try
        Return listBEObj
    End Function

End Class
