' Lists the payment details recorded against outstanding sales of the sellers assigned to a
' collector, newest collection first.
Imports MySql.Data.MySqlClient
Imports Entities
Imports System.Data.SqlClient

Public Class DALPauroPagos


    Function ListPauroPagos(idCobrador As String, idgestion As Integer, idSucursal As String) As List(Of PauroPagos)
        Dim cn As New Conection
        Try
            Dim da As New MySqlDataAdapter
            Dim _query As String
            Dim lista As New List(Of PauroPagos)

            _query = "  Select co.IdCobrador, cb.Fecha, cb.Descripcion, c.IdCliente, c.Nombre As Cliente,dcb.Monto  " +
" From tblcccobroctas cb, tblccctascobrar cc, tblccdetcobroctas dcb, tblventaeditorial v, tblclientes c, tblcobradores co " +
"   Where dcb.idregistro = cc.idregistro And cb.idcobro = dcb.idcobro  " +
"  and cc.IdTipo='1' and cb.estado <> 0 and " +
"     cc.nrodoc = v.idventa  and cc.estado <>0    " +
"  and c.idcliente = v.idcliente and c.idcliente = cc.idcliente and v.montosaldo > 0    " +
" and co.IdCobrador = cb.IdCobrador   " +
" And v.IdSucursal = @idSucursal and v.IdGestion= " + CStr(idgestion) + " and   v.IdVendedor in(SELECT IdVendedor from tbldetasignacioncartera det inner join tblasignacioncartera asig on asig.IdRegistro= det.IdRegistro where IdCobrador = @idCobrador)  " +
" order by cb.idCobro desc "


            Dim cmd As New MySqlCommand
            cmd.Connection = cn.conexion
            cmd.CommandText = _query
            cmd.Parameters.AddWithValue("@idSucursal", idSucursal)
            cmd.Parameters.AddWithValue("@idCobrador", idCobrador)
            da.SelectCommand = cmd
            Dim dr As MySqlDataReader

            dr = cmd.ExecuteReader()

            While (dr.Read() = True)

                Dim BEPago As New PauroPagos

                ' Each row is one collection-detail amount, so a single collection spread over
                ' several receivables produces several items.
                BEPago.IdCobrador = dr.GetString(0)
                If (Not dr.IsDBNull(1)) Then BEPago.Fecha = dr.GetDateTime(1)
                If (Not dr.IsDBNull(2)) Then BEPago.Descripcion = dr.GetString(2)
                If (Not dr.IsDBNull(3)) Then BEPago.IdCliente = dr.GetString(3)
                If (Not dr.IsDBNull(4)) Then BEPago.Cliente = dr.GetString(4)
                If (Not dr.IsDBNull(5)) Then BEPago.Monto = dr.GetDouble(5)

                lista.Add(BEPago)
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
