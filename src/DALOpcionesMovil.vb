' Lists the active mobile screen options, each paired with the screen it belongs to, as
' OpcionMovil objects. One query joins the options table to the screens table and keeps only
' options whose Estado is 1. The reader maps the four aliased columns by position, and a failure
' returns Nothing.
Imports Entities
Imports MySql.Data.MySqlClient

Public Class DALOpcionesMovil
    Public Function ListAll() As List(Of OpcionMovil)
        Try
            Dim conection As Conection = New Conection
            Dim dataAdapter As MySqlDataAdapter = New MySqlDataAdapter()

            Dim SQLString As String
            Dim BEList As List(Of OpcionMovil) = New List(Of OpcionMovil)

            ' A screen with several active options appears once per option, so IdPantalla and
            ' DescPantalla repeat across rows.
            SQLString = " SELECT PM.IdPantalla,PM.DESCRIPCION as DescPantalla ,OPM.IdOpcionesPantallaMovil as IdOpcion,OPM.DESCRIPCION AS DescOpcion
                    FROM tblopcionespantallamovil OPM                                        
                    INNER JOIN tblpantallamovil PM ON PM.IdPantalla = OPM.IdPantalla 
                    WHERE OPM.Estado = 1  "


            Dim cmd As MySqlCommand = New MySqlCommand()
            cmd.Connection = conection.conexion
            cmd.CommandText = SQLString
            dataAdapter.SelectCommand = cmd

            Dim dataReader2 As MySqlDataReader = cmd.ExecuteReader()
            While dataReader2.Read()
                Dim BEObj As OpcionMovil = New OpcionMovil()

                ' Column 0 needs no null check, because the INNER JOIN on IdPantalla only returns
                ' rows where the values matched, which rules out NULL.
                BEObj.IdPantalla = dataReader2.GetInt32(0)
                If (Not dataReader2.IsDBNull(1)) Then BEObj.DescPantalla = dataReader2.GetString(1)
                If (Not dataReader2.IsDBNull(2)) Then BEObj.IdOpcion = dataReader2.GetInt32(2)
                If (Not dataReader2.IsDBNull(3)) Then BEObj.DescOpcion = dataReader2.GetString(3)

                BEList.Add(BEObj)
            End While
            dataReader2.Close()
            conection.dispose()

            Return BEList
        Catch ex As Exception
            Return Nothing
        End Try
    End Function


End Class
