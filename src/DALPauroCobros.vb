' Builds the list of outstanding sales that a collector must chase in one management period,
' reading them with a single joined query into PauroCobros objects.
Imports MySql.Data.MySqlClient
Imports Entities
Imports System.Data.SqlClient

Public Class DALPauroCobros

    ''' <summary>
    ''' Returns sales with an estado of at least 2 and a positive montoSaldo whose seller appears in
    ''' an active (estado = 1) detail of the collector's portfolio assignments. The collector's id
    ''' and name come from tblcobradores through the assignment. The query has no DISTINCT, so a
    ''' sale repeats once for each active detail row that matches its seller. On failure the result
    ''' is Nothing, and the connection is disposed in Finally either way.
    ''' </summary>
    Function ListPedidoFood(idCobrador As String, idgestion As Integer) As List(Of PauroCobros)
        Dim cn As New Conection
        Try
            Dim da As New MySqlDataAdapter
            Dim _query As String
            Dim lista As New List(Of PauroCobros)

            ' idgestion is appended as text, not bound: an idgestion of 5 ends the query with
            ' "ve.idGestion =5". Only @idCobrador is a parameter.
            _query = " Select  ve.IdVenta As idVenta," +
"ve.fecha As fechaVenta," +
"ve.MontoVenta As montoVenta," +
"ve.MontoPagado As montoPagado," +
"ve.MontoSaldo As montoSaldo," +
"ve.MontoDevuelto As montoDevuelto," +
"  cc.IdCobrador As idVendedor," +
"cc.nombre As nombreVendedor," +
" c.IdCliente as idCliente," +
" c.nombre As nombreCliente," +
" c.IdGrupoCliente As idGrupoCliente," +
"gc.descripcion as colegio," +
" c.IdSucursal as idSucursal" +
" FROM tblventaeditorial ve " +
" inner Join tblasignacioncartera ac on ac.IdCobrador = @idCobrador" +
" inner Join tbldetasignacioncartera dac on dac.IdRegistro =  ac.IdRegistro  " +
" inner Join tblcobradores cc on cc.IdCobrador = ac.IdCobrador " +
" inner Join tblvendedores v on v.IdVendedor = ve.IdVendedor and ve.idVendedor =dac.IdVendedor" +
" inner Join tblclientes c on c.IdCliente = ve.IdCliente  " +
" inner Join tblgrupoclientes gc on gc.IdGrupoCliente = c.IdGrupoCliente" +
" where ve.estado >= 2 And ve.montoSaldo > 0 and dac.estado = 1 and ve.idGestion =" + CStr(idgestion)


            Dim cmd As New MySqlCommand
            cmd.Connection = cn.conexion
            cmd.CommandText = _query
            cmd.Parameters.AddWithValue("@idCobrador", idCobrador)
            da.SelectCommand = cmd
            Dim dr As MySqlDataReader

            dr = cmd.ExecuteReader()

            While (dr.Read() = True)

                Dim BECobro As New PauroCobros

                ' Ordinals follow the SELECT aliases from idVenta (0) to idSucursal (12). idVenta
                ' is read without a null check, and a missing value anywhere else leaves that
                ' property at its default.
                BECobro.idVenta = dr.GetString(0)
                If (Not dr.IsDBNull(1)) Then BECobro.fechaVenta = dr.GetDateTime(1)
                If (Not dr.IsDBNull(2)) Then BECobro.montoVenta = dr.GetDouble(2)
                If (Not dr.IsDBNull(3)) Then BECobro.montoPagado = dr.GetDouble(3)
                If (Not dr.IsDBNull(4)) Then BECobro.montoSaldo = dr.GetDouble(4)
                If (Not dr.IsDBNull(5)) Then BECobro.montoDevuelto = dr.GetDouble(5)
                If (Not dr.IsDBNull(6)) Then BECobro.idVendedor = dr.GetString(6)
                If (Not dr.IsDBNull(7)) Then BECobro.nombreVendedor = dr.GetString(7)
                If (Not dr.IsDBNull(8)) Then BECobro.idCliente = dr.GetString(8)
                If (Not dr.IsDBNull(9)) Then BECobro.nombreCliente = dr.GetString(9)
                If (Not dr.IsDBNull(10)) Then BECobro.idGrupoCliente = dr.GetString(10)
                If (Not dr.IsDBNull(11)) Then BECobro.colegio = dr.GetString(11)
                If (Not dr.IsDBNull(12)) Then BECobro.idSucursal = dr.GetString(12)

                lista.Add(BECobro)
            End While

            dr.Dispose()
            dr.Close()
            cn.dispose()

            Return lista

        Catch ex As Exception

            Return Nothing
        Finally
            cn.dispose()
        End Try
    End Function


End Class
