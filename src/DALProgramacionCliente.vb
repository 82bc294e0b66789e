' Reads the IdRegistro and IdCliente pairs from tblclientediames into ProgramacionCliente objects,
' skipping rows where either column is NULL.
Imports Entities
Imports MySql.Data.MySqlClient

Public Class DALProgramacionCliente

    Public Function ListAll() As List(Of ProgramacionCliente)

        Dim dr As MySqlDataReader = Nothing
        Dim oConection As New Conection
        Dim listBEObj As New List(Of ProgramacionCliente)
        Try
            Dim adapter As New MySqlDataAdapter
            Dim sql As String = "  SELECT IdRegistro,IdCliente from tblclientediames where IdRegistro is not null and IdCliente is not null"

            Dim command As New MySqlCommand
            command.Connection = oConection.conexion
            command.CommandText = sql
            adapter.SelectCommand = command
            dr = command.ExecuteReader()
            While dr.Read
                Dim BEObj As New ProgramacionCliente
                BEObj.IdRegistro = dr.GetInt64(0)
                If Not dr.IsDBNull(1) Then
                    BEObj.IdCliente = dr.GetString(1)

                End If
                listBEObj.Add(BEObj)
            End While
        Catch ex As Exception
            ' On any error the partly filled list is discarded, and Nothing is returned through
            ' the common Return below.
            listBEObj = Nothing
        Finally
            ' Finally closes the reader and the connection whether the loop finished or failed; dr
            ' is still Nothing if ExecuteReader never ran, which this check covers.
            If dr IsNot Nothing Then
                dr.Dispose()
                dr.Close()
            End If
            oConection.dispose()
        End Try
        Return listBEObj
    End Function


End Class
