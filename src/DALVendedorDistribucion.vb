' Looks up one vendor from tblvendedores and maps its seven columns into a VendedorDistribucion.
' SearchById and SearchByImei join tblparametromobil, so they find only vendors that have a row
' there, matched by vendor id or by Imei. SearchByIdVendedor reads tblvendedores alone. All three
' return Nothing when no row matches or any error occurs.
Imports Entities
Imports MySql.Data.MySqlClient

Public Class DALVendedorDistribucion


    ''' <summary>
    ''' Because of the inner join, a vendor present in tblvendedores but absent from
    ''' tblparametromobil is not found here; SearchByIdVendedor covers that case.
    ''' </summary>
    Public Function SearchById(id As String) As VendedorDistribucion
        Dim oConection As New Conection
        Try
            Dim adapter As New MySqlDataAdapter
            Dim sql As String
            Dim oBE As New VendedorDistribucion
            sql = " SELECT v.IdVendedor,v.IdSucursal,v.nombre,v.direccion,v.telefono,v.referencia,v.email FROM tblvendedores v inner join tblparametromobil a on a.IdVendedor = v.IdVendedor where a.IdVendedor=@id"
            Dim command As New MySqlCommand
            command.Connection = oConection.conexion
            command.CommandText = sql
            ' A Nothing id is bound as an empty string instead of NULL.
            command.Parameters.AddWithValue("@id", If(id, ""))
            adapter.SelectCommand = command
            Dim dr As MySqlDataReader = command.ExecuteReader()

            ' If the join yields several rows for one vendor, only the first is mapped.
            If dr.Read Then
                ' IdVendedor is read without a null check; the other six columns keep their
                ' defaults when NULL.
                oBE.idVendedor = dr.GetString(0)
                If Not dr.IsDBNull(1) Then
                    oBE.idSucursal = dr.GetString(1)
                End If
                If Not dr.IsDBNull(2) Then
                    oBE.nombre = dr.GetString(2)
                End If

                If Not dr.IsDBNull(3) Then
                    oBE.direccion = dr.GetString(3)

                End If

                If Not dr.IsDBNull(4) Then
                    oBE.telefono = dr.GetString(4)
                End If

                If Not dr.IsDBNull(5) Then
                    oBE.referencia = dr.GetString(5)
                End If

                If Not dr.IsDBNull(6) Then
                    oBE.email = dr.GetString(6)
                End If
            Else
                ' With no row, Nothing is returned, and Finally still disposes the connection.
                Return Nothing
            End If
            dr.Close()
            oConection.dispose()
            Return oBE
        Catch ex As Exception
            Return Nothing
        Finally
            oConection.dispose()
        End Try

    End Function

    ''' <summary>
    ''' Uses the same mapping as SearchById but without the join, so any vendor row with this
    ''' IdVendedor is found.
    ''' </summary>
    Public Function SearchByIdVendedor(id As String) As VendedorDistribucion
        Dim oConection As New Conection
        Try
            Dim adapter As New MySqlDataAdapter
            Dim sql As String
            Dim oBE As New VendedorDistribucion
            sql = " SELECT v.IdVendedor,v.IdSucursal,v.nombre,v.direccion,v.telefono,v.referencia,v.email FROM tblvendedores v  where v.IdVendedor=@id"
            Dim command As New MySqlCommand
            command.Connection = oConection.conexion
            command.CommandText = sql
            command.Parameters.AddWithValue("@id", If(id, ""))
            adapter.SelectCommand = command
            Dim dr As MySqlDataReader = command.ExecuteReader()

            If dr.Read Then
                oBE.idVendedor = dr.GetString(0)
                If Not dr.IsDBNull(1) Then
                    oBE.idSucursal = dr.GetString(1)
                End If
                If Not dr.IsDBNull(2) Then
                    oBE.nombre = dr.GetString(2)
                End If

                If Not dr.IsDBNull(3) Then
                    oBE.direccion = dr.GetString(3)

                End If

                If Not dr.IsDBNull(4) Then
                    oBE.telefono = dr.GetString(4)
                End If

                If Not dr.IsDBNull(5) Then
                    oBE.referencia = dr.GetString(5)
                End If

                If Not dr.IsDBNull(6) Then
                    oBE.email = dr.GetString(6)
                End If
            Else
                Return Nothing
            End If
            dr.Close()
            oConection.dispose()
            Return oBE
        Catch ex As Exception
            ' Exceptions are swallowed and reported as Nothing, which callers cannot tell apart
            ' from a missing vendor.
            Return Nothing
        Finally
            oConection.dispose()
        End Try

    End Function


    ''' <summary>
    ''' Finds the vendor whose tblparametromobil row has this Imei. Using blocks dispose the reader,
    ''' the command and the Conection on every exit, including the early Return Nothing and
    ''' exceptions.
    ''' </summary>
    Public Function SearchByImei(id As String) As VendedorDistribucion
        Try
            Dim oConection As New Conection
            Dim oBE As New VendedorDistribucion
            ' Using oConection relies on Conection implementing IDisposable; its End Using takes
            ' the place of the explicit dispose calls made by the other lookups.
            Using oConection
                Using command As New MySqlCommand
                    Dim adapter As New MySqlDataAdapter
                    Dim sql As String
                    sql = " SELECT v.IdVendedor,v.IdSucursal,v.nombre,v.direccion,v.telefono,v.referencia,v.email FROM tblvendedores v inner join tblparametromobil a on a.IdVendedor = v.IdVendedor where a.Imei=@id"

                    command.Connection = oConection.conexion
                    command.CommandText = sql
                    command.Parameters.AddWithValue("@id", If(id, ""))
                    adapter.SelectCommand = command

                    Using dr As MySqlDataReader = command.ExecuteReader()

                        ' Only the first row is taken, so if several tblparametromobil rows share
                        ' an Imei, the vendor returned depends on the row order from the server.
                        If dr.Read Then
                            oBE.idVendedor = dr.GetString(0)
                            If Not dr.IsDBNull(1) Then
                                oBE.idSucursal = dr.GetString(1)
                            End If
                            If Not dr.IsDBNull(2) Then
                                oBE.nombre = dr.GetString(2)
                            End If

                            If Not dr.IsDBNull(3) Then
                                oBE.direccion = dr.GetString(3)

                            End If

                            If Not dr.IsDBNull(4) Then
                                oBE.telefono = dr.GetString(4)
                            End If

                            If Not dr.IsDBNull(5) Then
                                oBE.referencia = dr.GetString(5)
                            End If

                            If Not dr.IsDBNull(6) Then
                                oBE.email = dr.GetString(6)
                            End If
                        Else
                            ' Returning inside the Using blocks still disposes the reader, the
                            ' command and the connection before leaving.
                            Return Nothing
                        End If
                    End Using
                End Using
            End Using
            Return oBE
        Catch ex As Exception
            ' Errors from connecting, querying or mapping all become Nothing.
            Return Nothing
        End Try

    End Function

End Class
