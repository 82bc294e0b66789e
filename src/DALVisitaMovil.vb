' Fetches the mobile visit for one IdCodigo, copying the row's columns by position into a
' VisitaMovil. If several rows match, each overwrites the previous one, so the last row read wins.
' No match returns Nothing, and so does any error.
Imports Entities
Imports MySql.Data.MySqlClient
Imports System.Text

Public Class DALVisitaMovil


    Function GetVisitaMovil(idCodigo As Integer) As VisitaMovil
        Try
            Dim connection As New Conection
            Dim dataAdapter As New MySqlDataAdapter
            Dim sql As String = ""
            ' item is declared without a type, so it is an Object and the property assignments
            ' below are late-bound.
            Dim item

            ' idCodigo is appended as text, so 15 produces "... where IdCodigo = 15".
            sql = " SELECT * FROM tblvisitamovil " &
                " where IdCodigo = " & idCodigo

            Dim cmd As MySqlCommand = New MySqlCommand
            cmd.Connection = connection.conexion
            cmd.CommandText = sql
            dataAdapter.SelectCommand = cmd

            Dim reader As MySql.Data.MySqlClient.MySqlDataReader = cmd.ExecuteReader

            item = Nothing

            Do While reader.Read

                item = New VisitaMovil
                ' IdVisita has no null check. IdGrupo and IdTipoCiudad are read as strings, while
                ' the other ids are read as integers.
                item.IdVisita = reader.GetInt32(0)
                If Not reader.IsDBNull(1) Then item.IdCodigo = reader.GetInt32(1)
                If Not reader.IsDBNull(2) Then item.Descripcion = reader.GetString(2)
                If Not reader.IsDBNull(3) Then item.IdGrupo = reader.GetString(3)
                If Not reader.IsDBNull(4) Then item.IdTipoCiudad = reader.GetString(4)
                If Not reader.IsDBNull(5) Then item.IdTipoNegocio = reader.GetInt32(5)
                If Not reader.IsDBNull(6) Then item.IdRuta = reader.GetInt32(6)
                If Not reader.IsDBNull(7) Then item.IdZona = reader.GetInt32(7)
                If Not reader.IsDBNull(8) Then item.IdDia = reader.GetInt32(8)
                If Not reader.IsDBNull(9) Then item.Estado = reader.GetInt32(9)
            Loop

            reader.Close()
            connection.dispose()

            Return item
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

End Class
