' Loads every detail line of one local invoice with a SELECT on the invoice id and copies each
' row, by column position, into a DetFacturaLocal. Any failure returns Nothing instead of raising.
' Callers must therefore tell a failed read (Nothing) apart from an invoice with no lines (an
' empty list).
Imports MySql.Data.MySqlClient
Imports Entities

Public Class DALDetFacturaLocal


    Function ListAllByFactura(idFactura As Long) As List(Of DetFacturaLocal)

        Dim connection As New Conection
        Try
            Dim dataAdapter As New MySqlDataAdapter
            Dim sql As String
            Dim lst As New List(Of DetFacturaLocal)
            Dim BEObj As DetFacturaLocal

            ' The id is appended as text, so idFactura 42 produces "... where IdFactura =42".
            sql = " SELECT * FROM tbldetfacturaslocal" &
                  " where IdFactura =" & idFactura.ToString

            Dim cmd As MySqlCommand = New MySqlCommand
            cmd.Connection = connection.conexion
            cmd.CommandText = sql
            dataAdapter.SelectCommand = cmd

            Dim reader As MySql.Data.MySqlClient.MySqlDataReader = cmd.ExecuteReader

            Do While reader.Read

                BEObj = New DetFacturaLocal

                ' Column 0 is read without a null check, while NULLs in columns 1 to 8 leave the
                ' entity's defaults. Because the query is SELECT *, these ordinals depend on the
                ' table's column order.
                BEObj.IdDetFactura = reader.GetInt32(0)

                If Not reader.IsDBNull(1) Then BEObj.IdFactura = reader.GetInt32(1)
                If Not reader.IsDBNull(2) Then BEObj.IdEmpresa = reader.GetString(2)
                If Not reader.IsDBNull(3) Then BEObj.IdDosificacion = reader.GetInt32(3)
                If Not reader.IsDBNull(4) Then BEObj.IdSucursal = reader.GetString(4)
                If Not reader.IsDBNull(5) Then BEObj.IdProducto = reader.GetString(5)
                If Not reader.IsDBNull(6) Then BEObj.Precio = reader.GetDecimal(6)
                If Not reader.IsDBNull(7) Then BEObj.Cantidad = reader.GetDecimal(7)
                If Not reader.IsDBNull(8) Then BEObj.SubTotal = reader.GetDecimal(8)

                lst.Add(BEObj)
            Loop

            reader.Close()
            connection.dispose()

            Return lst
        Catch ex As Exception
            Return Nothing
        Finally
            connection.dispose()
        End Try
    End Function


End Class
