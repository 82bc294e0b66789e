' Loads the active local groups (estado = 1) from tblgrupolocal into a list of GrupoLocal, one
' object per row, mapping columns by position.
Imports Entities
Imports MySql.Data.MySqlClient
Public Class DALGrupoLocal
    Function ListAll() As List(Of GrupoLocal)
        Dim Conn = New Conection()
        Try
            Dim adaptador As New MySqlDataAdapter
#Region "QUERY"
            Dim llista As New List(Of GrupoLocal)
            Dim Sql As String
            Sql = " SELECT IdGrupo,descripcion,estado FROM tblgrupolocal where estado = 1"
#End Region
            Dim comando As New MySqlCommand
            With comando
                .Connection = Conn.conexion
                .CommandText = Sql
            End With
            adaptador.SelectCommand = comando
            Dim dr As MySqlDataReader = comando.ExecuteReader
            While dr.Read
                Dim beObj As New GrupoLocal


                ' IdGrupo has no null check. A NULL there, like any other failure, makes ListAll
                ' return Nothing instead of a partial list, while no matching rows give an empty
                ' list.
                beObj.IdGrupo = dr.GetString(0)
                If Not dr.IsDBNull(1) Then beObj.descripcion = dr.GetString(1)
                If Not dr.IsDBNull(2) Then beObj.estado = dr.GetInt32(2)

                llista.Add(beObj)
            End While
            dr.Close()
            Conn.dispose()
            Return llista
        Catch ex As Exception
            Return Nothing

        Finally
            Conn.dispose()
        End Try
    End Function

End Class
