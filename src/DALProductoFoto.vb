' Loads product photos as ProductoFoto objects, keeping only photos whose product in tblproductos
' has estado 1 or 10. The binary Foto column is turned into a Base64 string so the picture can be
' carried as text. A failure anywhere returns Nothing.
Imports Entities
Imports MySql.Data.MySqlClient

Public Class DALProductoFoto
    Public Function listAll() As List(Of ProductoFoto)
        Try
            Dim conection As Conection = New Conection
            Dim dataAdapter As MySqlDataAdapter = New MySqlDataAdapter()

            Dim SQLString As String
            Dim BEList As List(Of ProductoFoto) = New List(Of ProductoFoto)

            SQLString = " SELECT fp.id,fp.IdProducto,fp.Foto,fp.Descripcion,fp.Estado FROM tblfotoproducto fp inner join tblproductos p on p.IdProducto = fp.IdProducto where p.estado in (1,10)"


            Dim cmd As MySqlCommand = New MySqlCommand()
            cmd.Connection = conection.conexion
            cmd.CommandText = SQLString
            dataAdapter.SelectCommand = cmd
            Dim dataReader2 As MySqlDataReader = cmd.ExecuteReader()
            While dataReader2.Read()
                Dim BEObj As ProductoFoto = New ProductoFoto()
                ' Id is read as Int64 and without a null check.
                BEObj.Id = dataReader2.GetInt64(0)
                If (Not dataReader2.IsDBNull(1)) Then BEObj.IdProducto = dataReader2.GetString(1)

                ' dataReader2(2) is passed as an Object and must hold a byte array for
                ' Convert.ToBase64String. Every three bytes become four Base64 characters, so the
                ' text is about a third larger than the image.
                If (Not dataReader2.IsDBNull(2)) Then BEObj.Foto = Convert.ToBase64String(dataReader2(2))
                If (Not dataReader2.IsDBNull(3)) Then BEObj.Descripcion = dataReader2.GetString(3)
                If (Not dataReader2.IsDBNull(4)) Then BEObj.Estado = dataReader2.GetInt32(4)
                BEList.Add(BEObj)
            End While
            dataReader2.Dispose()
            dataReader2.Close()
            conection.dispose()

            Return BEList
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

End Class
