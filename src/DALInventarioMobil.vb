' Inserts a mobile inventory header into tblinventariomobil when the entity's StatusType is Add,
' and reports the highest IdRegistro stored there. Save binds the entity's fields as parameters,
' while FindMaxId reads MAX(IdRegistro) with a single-value query. Each call uses its own
' Conection.
Imports Entities
Imports MySql.Data.MySqlClient

Public Class DALInventarioMobil
    Public Sub Save(ByRef BEObj As InventarioMobil)
        Dim SQLString As String = ""

        If (BEObj.StatusType = Enumerator.StatusType.Add) Then
            ' IdRegistro is sent as null and IdFecha is filled by the server's now(), so neither
            ' value comes from the entity.
            SQLString = "INSERT INTO tblinventariomobil (IdRegistro,IdAlmacen,Fecha,NroDoc,Tipo,Descripcion,Estado,IdUsuario,IdFecha)VALUES(null,@IdAlmacen, @Fecha,@NroDoc,@Tipo,@Descripcion,@Estado,@IdUsuario ,now())"
        ElseIf (BEObj.StatusType = Enumerator.StatusType.Edit) Then
        ElseIf (BEObj.StatusType = Enumerator.StatusType.Remove) Then
        End If

        Dim cn As Conection = New Conection()
        Try
            Dim _da As MySqlDataAdapter = New MySqlDataAdapter()
            Dim cmd As MySqlCommand = New MySqlCommand()


            If (BEObj.StatusType <> Enumerator.StatusType.None) Then
                cmd.Connection = cn.conexion
                cmd.CommandText = SQLString
                cmd.Parameters.AddWithValue("@IdAlmacen", BEObj.IdAlmacen)
                ' Fecha is sent as a formatted string, which drops the seconds: a time of 14:05:37
                ' is stored as 14:05.
                cmd.Parameters.AddWithValue("@Fecha", Format(BEObj.Fecha, "yyyy/MM/dd HH:mm"))
                ' IIf evaluates both branches and returns Object, so a zero NroDoc is sent as the
                ' string "0" and any other value as the number itself; Tipo is handled the same
                ' way.
                cmd.Parameters.AddWithValue("@NroDoc", IIf(BEObj.NroDoc = 0, "0", BEObj.NroDoc))
                cmd.Parameters.AddWithValue("@Tipo", IIf(BEObj.Tipo = 0, "0", BEObj.Tipo))
                cmd.Parameters.AddWithValue("@Descripcion", BEObj.Descripcion)
                cmd.Parameters.AddWithValue("@Estado", BEObj.Estado)
                cmd.Parameters.AddWithValue("@IdUsuario", BEObj.IdUsuario)
                _da.SelectCommand = cmd
                ' The insert runs through ExecuteReader, and the reader is discarded at once
                ' because no rows come back.
                Dim dtrd As MySqlDataReader = cmd.ExecuteReader()
                dtrd.Dispose()
                dtrd.Close()
            End If
        Catch ex As Exception
            ' Errors are rethrown to the caller, while Finally still disposes the connection.
            Throw ex
        Finally
            cn.dispose()
        End Try
    End Sub

    Public Function FindMaxId() As Int64
        Dim conection As Conection = New Conection
        Try
            Dim dataAdapter As MySqlDataAdapter = New MySqlDataAdapter()


            Dim SQLString As String
            SQLString = " SELECT max(IdRegistro) FROM tblinventariomobil "

            Dim cmd As MySqlCommand = New MySqlCommand()
            cmd.Connection = conection.conexion
            cmd.CommandText = SQLString
            dataAdapter.SelectCommand = cmd

            Dim maxId As Int64 = 0

            Dim dataReader2 As MySqlDataReader = cmd.ExecuteReader()
            If (dataReader2.Read()) Then
                ' On an empty table MAX returns NULL, GetInt32 then throws, and the Catch turns
                ' that into 0.
                maxId = dataReader2.GetInt32(0)
            Else
                Return maxId
            End If

            dataReader2.Close()
            conection.dispose()

            Return maxId
        Catch ex As Exception
            Return 0
        Finally
            conection.dispose()
        End Try
    End Function


End Class
