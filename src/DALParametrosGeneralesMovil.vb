' Loads every row of tblParametrosGeneralesMovil into ParametrosGeneralesMovil objects. Columns
' are mapped by position to an id, a type, a description, five text parameters and a status. The
' connection is created inside the Try and disposed after the rows are read. On any error the
' method returns Nothing.
Imports MySql.Data.MySqlClient
Imports Entities

Public Class DALParametrosGeneralesMovil


    Function ListAll() As List(Of ParametrosGeneralesMovil)
        Try
            Dim connection As New Conection
            Dim dataAdapter As New MySqlDataAdapter
            Dim sql As String
            Dim lst As New List(Of ParametrosGeneralesMovil)
            Dim BEObj As ParametrosGeneralesMovil

            sql = " SELECT * FROM tblParametrosGeneralesMovil "

            Dim cmd As MySqlCommand = New MySqlCommand
            cmd.Connection = connection.conexion
            cmd.CommandText = sql
            dataAdapter.SelectCommand = cmd
            Dim reader As MySql.Data.MySqlClient.MySqlDataReader = cmd.ExecuteReader
            Do While reader.Read
                BEObj = New ParametrosGeneralesMovil

                ' Ordinal 0 is read without a null check, and ordinals 1 to 8 follow the SELECT *
                ' column order. Par1 to Par5 are read as strings, and NULLs leave the entity's
                ' defaults.
                BEObj.IdParametroGeneral = reader.GetInt32(0)

                If Not reader.IsDBNull(1) Then BEObj.Tipo = reader.GetString(1)
                If Not reader.IsDBNull(2) Then BEObj.Descripcion = reader.GetString(2)
                If Not reader.IsDBNull(3) Then BEObj.Par1 = reader.GetString(3)
                If Not reader.IsDBNull(4) Then BEObj.Par2 = reader.GetString(4)
                If Not reader.IsDBNull(5) Then BEObj.Par3 = reader.GetString(5)
                If Not reader.IsDBNull(6) Then BEObj.Par4 = reader.GetString(6)
                If Not reader.IsDBNull(7) Then BEObj.Par5 = reader.GetString(7)
                If Not reader.IsDBNull(8) Then BEObj.Estado = reader.GetInt32(8)

                lst.Add(BEObj)
            Loop
            reader.Close()
            connection.dispose()

            Return lst
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
End Class
