' Reads carriers from tbltransportistas into Transportista objects, either one by its
' IdTransportista or the whole table. Each method opens its own Conection and maps the six columns
' in the same order. NULL optional columns keep their defaults, and any failure is reported as
' Nothing.
Imports Entities
Imports MySql.Data.MySqlClient

Public Class DALTransportista


    Public Function SearchById(id As String) As Transportista
        Dim oConection As New Conection
        Try
            Dim adapter As New MySqlDataAdapter
            Dim sql As String
            Dim BEObj As New Transportista
            sql = " SELECT IdTransportista,Nombre,Direccion,Telefono,Referencia,Estado FROM tbltransportistas where IdTransportista=@id"
            Dim command As New MySqlCommand
            command.Connection = oConection.conexion
            command.CommandText = sql
            ' The id goes in as a bound parameter, so it is never concatenated into the SQL text.
            command.Parameters.AddWithValue("@id", id)
            adapter.SelectCommand = command
            Dim dr As MySqlDataReader = command.ExecuteReader()

            ' Only the first matching row is mapped; further rows with the same id are ignored.
            If dr.Read Then
                BEObj.IdTransportista = dr.GetString(0)
                If Not dr.IsDBNull(1) Then
                    BEObj.Nombre = dr.GetString(1)
                End If
                If Not dr.IsDBNull(2) Then
                    BEObj.Direccion = dr.GetString(2)
                End If

                If Not dr.IsDBNull(3) Then

                    BEObj.Telefono = dr.GetString(3)
                End If

                If Not dr.IsDBNull(4) Then
                    BEObj.Referencia = dr.GetString(4)
                End If

                If Not dr.IsDBNull(5) Then
                    BEObj.Estado = dr.GetInt32(5)
                End If
            Else
                ' With no matching row the method returns Nothing, and the Finally block still
                ' disposes the connection.
                Return Nothing
            End If
            dr.Close()
            oConection.dispose()
            Return BEObj
        Catch ex As Exception
            Return Nothing
        Finally
            ' Finally runs after the Return statements too, so the connection is disposed on the
            ' found, not-found and error paths.
            oConection.dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns every carrier with no filter on Estado, unlike the group listing, which keeps only
    ''' estado 2.
    ''' </summary>
    Public Function listAll() As List(Of Transportista)
        Try
            Dim oConection As New Conection
            Dim adapter As New MySqlDataAdapter
            Dim sql As String
            Dim listBEObj As New List(Of Transportista)
            sql = " SELECT IdTransportista,Nombre,Direccion,Telefono,Referencia,Estado FROM tbltransportistas"
            Dim command As New MySqlCommand
            command.Connection = oConection.conexion
            command.CommandText = sql
            adapter.SelectCommand = command
            Dim dr As MySqlDataReader = command.ExecuteReader()

            While dr.Read
                Dim BEObj As New Transportista
                BEObj.IdTransportista = dr.GetString(0)
                If Not dr.IsDBNull(1) Then
                    BEObj.Nombre = dr.GetString(1)
                End If
                If Not dr.IsDBNull(2) Then
                    BEObj.Direccion = dr.GetString(2)
                End If

                If Not dr.IsDBNull(3) Then

                    BEObj.Telefono = dr.GetString(3)
                End If

                If Not dr.IsDBNull(4) Then
                    BEObj.Referencia = dr.GetString(4)
                End If

                If Not dr.IsDBNull(5) Then
                    BEObj.Estado = dr.GetInt32(5)
                End If
                listBEObj.Add(BEObj)
            End While
            dr.Close()
            oConection.dispose()
            Return listBEObj
        Catch ex As Exception
            ' A failure while reading returns Nothing instead of the rows read so far.
            Return Nothing
        End Try

    End Function
End Class
