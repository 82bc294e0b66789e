' Reads customer rows from the MySQL table tblclientefood for a comma-separated list of ids and
' maps each row to a Customer entity. The id text is split, each piece gets its own numbered
' command parameter, and the IN clause is built only from those parameter names, so the id values
' are bound rather than written into the SQL text. The connection comes from Conection, and its
' dispose runs on the success path and again in Finally.
Imports Entities
Imports MySql.Data.MySqlClient
Imports MySql.Data
Public Class DALCustomer

    Public Sub New()
    End Sub

    Public Function ListCustomers(idTipoCliente As String) As List(Of Customer)
        Dim oConectar As New Conection
        Try

            Dim adapter As New MySqlDataAdapter
            Dim sql As String
            Dim lstCustomers As New List(Of Customer)
            ' RemoveEmptyEntries drops blank pieces, so "5, '7',," splits into "5" and " '7'"
            ' before trimming.
            Dim ids As String() = idTipoCliente.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
            Dim nombresParametros As New List(Of String)
            ' Builds @id0, @id1 and so on, in the same order as ids, so index i pairs each name
            ' with its value when binding.
            For i As Integer = 0 To ids.Length - 1
                nombresParametros.Add("@id" & i)
            Next
            sql =
                " SELECT IdCliente,nombre,correo,telefono1,telefono2,telefono3,Direccion,Entre,Referencia,latitud,longitud FROM tblclientefood where IdCliente in (" + String.Join(",", nombresParametros) + ");"


            Dim comando As New MySqlCommand
            comando.Connection = oConectar.conexion
            comando.CommandText = sql
            For i As Integer = 0 To ids.Length - 1
                ' Strips spaces first and then any surrounding single or double quotes, so " '7'"
                ' binds as 7 and a quoted list such as "'5','7'" works like "5,7".
                comando.Parameters.AddWithValue(nombresParametros(i), ids(i).Trim().Trim("'"c, """"c))
            Next
            adapter.SelectCommand = comando
            Dim oReader As MySqlDataReader
            oReader = comando.ExecuteReader()
            ' Ordinals follow the SELECT column order; IdCliente is read without a null check, and
            ' every other column keeps its default when NULL.
            While oReader.Read()

                Dim oCustomers As New Customer
                oCustomers.IdCliente = oReader.GetString(0)
                If oReader.IsDBNull(1) = False Then oCustomers.nombre = oReader.GetString(1)
                If oReader.IsDBNull(2) = False Then oCustomers.correo = oReader.GetString(2)
                If oReader.IsDBNull(3) = False Then oCustomers.telefono1 = oReader.GetString(3)
                If oReader.IsDBNull(4) = False Then oCustomers.telefono2 = oReader.GetString(4)
                If oReader.IsDBNull(5) = False Then oCustomers.telefono3 = oReader.GetString(5)
                If oReader.IsDBNull(6) = False Then oCustomers.Direccion = oReader.GetString(6)
                If oReader.IsDBNull(7) = False Then oCustomers.Entre = oReader.GetString(7)
                If oReader.IsDBNull(8) = False Then oCustomers.Referencia = oReader.GetString(8)
                If oReader.IsDBNull(9) = False Then oCustomers.latitud = oReader.GetString(9)
                If oReader.IsDBNull(10) = False Then oCustomers.longitud = oReader.GetString(10)

                lstCustomers.Add(oCustomers)
            End While
            oReader.Dispose()
            oReader.Close()

            oConectar.dispose()

            Return lstCustomers

        Catch ex As Exception
            ' Any failure returns Nothing rather than an empty list, so callers must check for
            ' Nothing.
            Return Nothing
        Finally
            ' Runs on every path, so after a successful read dispose is called a second time.
            oConectar.dispose()
        End Try
    End Function


End Class
