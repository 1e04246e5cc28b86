' Sends queued sales for one branch to the WsDorrevio web service. Each folio of type 'V' in
' r_folioventa has its header, detail lines, payments and movements loaded into one shared
' DataSet, which is passed to ProcesaVentas. The queue row is deleted only when every read and the
' call succeed, so failed sales stay queued for a later run. The caller's connection is opened and
' closed here, and the result is the last service reply or an error text.
Imports Herramientas.WsDorrevio

Public Class EnviaInfo
    Public Function EnviaVentas(ByVal intSucursal As Integer, ByVal conSQL As SqlClient.SqlConnection) As String
        ' Folio and transaction are read through ToString and converted to Double. A folio of 1502
        ' becomes 1502 and is written back as "1502" in the queries.
        Dim df As Double = 0
        Dim dt As Double = 0
        Dim i As Integer
        Dim sql As String
        Dim dsDatos As DataSet
        Dim dp As SqlClient.SqlDataReader
        Dim da, da1, da2, da3 As SqlClient.SqlDataAdapter
        Dim mensaje As String = ""
        Dim scmdUpdate As SqlClient.SqlCommand
        Dim cadCabVenta, cadDetVenta, cadPagos, cadMovimientos As String
        i = 0
        cadCabVenta = ""
        cadDetVenta = ""
        cadPagos = ""
        cadMovimientos = ""
        Dim WS As New WsDorrevio.WsDorrevio
        scmdUpdate = New SqlClient.SqlCommand("", conSQL)
        Try
            ' If the connection cannot be opened, -1 is returned and arrives as the string "-1".
            conSQL.Open()
        Catch ex As Exception
            Return -1
        End Try
        sql = "select fv_folio, fv_transaccion from r_folioventa where fv_tipotrans='V' order by fv_folio"
        dsDatos = New DataSet
        Try
            Dim cmd As New SqlClient.SqlCommand(sql, conSQL)
            dp = cmd.ExecuteReader
            While dp.Read
                df = dp.GetValue(0).ToString
                dt = dp.GetValue(1).ToString
                ' i counts the steps that failed for the current folio, so it restarts at zero for
                ' each folio.
                i = 0
                Try
                    ' Clearing removes the previous sale's rows so they are not sent again. On the
                    ' first folio the tables do not exist yet, so Tables returns Nothing and the
                    ' resulting exception is ignored.
                    dsDatos.Tables("R_CabVenta").Clear()
                Catch ex As Exception
                End Try
                Try
                    dsDatos.Tables("R_DetVenta").Clear()
                Catch ex As Exception
                End Try
                Try
                    dsDatos.Tables("R_Pagos").Clear()
                Catch ex As Exception

                End Try
                Try
                    dsDatos.Tables("R_Movimientos").Clear()
                Catch ex As Exception
                End Try
                ' isnull puts a blank or zero in place of nulls, so the service receives values
                ' instead of DBNull.
                cadCabVenta = "select CV_Empresa,CV_Suc,CV_Folio,CV_Fecha,isnull(CV_Cliente,' ') CV_Cliente,CV_Subtotal,CV_Descuento,CV_Iva,CV_Total,CV_Cajero,CV_Usuario,CV_PC,isnull(CV_Factura,' ') CV_Factura,CV_ImpPagado,CV_Estatus,CV_ClaveVend,CV_Transaccion, isnull(CV_TipoRef,' ') CV_TipoRef,isnull(CV_Referencia,' ') CV_Referencia,isnull(CV_CFDI_Enviado,'0') CV_CFDI_Enviado,isnull(CV_CFDI_FEC,' ') CV_CFDI_FEC,isnull(CV_TipoVend,' ') CV_TipoVend,isnull(CV_Origen,' ') CV_Origen,isnull(cv_primeracompra,' ') cv_primeracompra  from r_cabventa where cv_suc=" & intSucursal.ToString.Trim & " and cv_folio=" & df.ToString.Trim
                cadDetVenta = "select DV_Empresa,DV_Suc,DV_Folio,DV_Fecha,DV_Cliente,DV_ClaveProd,DV_Cantidad,DV_Precio,DV_PorcenIva,DV_Subtotal,DV_Descuento,DV_Iva,DV_Total,DV_ClaveProm,DV_Cargo,isnull(DV_CanDev,0) DV_CanDev,DV_Secuencia,DV_Area,DV_Peso,DV_Transaccion,isnull(DV_Salidas,'0') DV_Salidas,DV_PorcenDesc,DV_Costo,isnull(DV_Origen,' ') DV_Origen ,DV_Especial,isnull(DV_EstadoPuntos,0) DV_EstadoPuntos,isnull(DV_EstadoPuntos,0) DV_EstadoPuntos from r_detventa where dv_suc=" & intSucursal.ToString.Trim & " and dv_folio=" & df.ToString.Trim
                ' Payments are matched on p_ticket against the folio.
                cadPagos = "select P_empresa,P_Suc,P_Folio,P_Fecha,P_Ticket,P_FormaPag,isnull(P_Banco,'') P_Banco, isnull(P_Docto,'') P_Docto,P_Importe,P_Transaccion,P_Pagado,P_cambio,isnull(P_Origen,'') P_Origen, isnull(P_EstadoPuntos,0) P_EstadoPuntos,isnull(P_TarjetaCL,'') P_TarjetaCL from r_pagos where p_suc=" & intSucursal.ToString.Trim & " and p_ticket=" & df.ToString.Trim
                ' Movements are keyed by the transaction number, not the folio.
                cadMovimientos = "select * from r_movimientos where m_suc=" & intSucursal.ToString.Trim & " and m_transaccion=" & dt.ToString.Trim
                da = New SqlClient.SqlDataAdapter(cadCabVenta, conSQL)
                da1 = New SqlClient.SqlDataAdapter(cadDetVenta, conSQL)
                da3 = New SqlClient.SqlDataAdapter(cadPagos, conSQL)
                da2 = New SqlClient.SqlDataAdapter(cadMovimientos, conSQL)
                ' Each Fill has its own Try, so a failed read only raises i and the remaining
                ' reads still run.
                Try
                    da.Fill(dsDatos, "R_CabVenta")
                Catch ex As Exception
                    i = i + 1
                End Try
                Try
                    da1.Fill(dsDatos, "R_DetVenta")
                Catch ex2 As Exception
                    i = i + 1
                End Try
                Try
                    da3.Fill(dsDatos, "R_Pagos")
                Catch ex3 As Exception
                    i = i + 1
                End Try
                Try
                    da2.Fill(dsDatos, "R_Movimientos")
                Catch ex4 As Exception
                    i = i + 1
                End Try
                Try
                    ' The sale is sent only when all four reads succeed. If this call throws, or a
                    ' read failed, mensaje keeps the previous sale's reply.
                    If i = 0 Then mensaje = WS.ProcesaVentas(dsDatos)
                Catch ex5 As Exception
                    i = i + 1
                End Try
                ' Only a fully successful folio leaves the queue.
                If i = 0 Then
                    Dim sqlBorrar As String
                    sqlBorrar = "delete R_FolioVenta where fv_folio =" & df
                    scmdUpdate.CommandText = sqlBorrar
                    Try
                        ' A failed delete stops the loop at once, so the remaining queued folios
                        ' wait for another call.
                        scmdUpdate.ExecuteScalar()
                    Catch ex As Exception
                        mensaje = "Error al Borrar Folio"
                        dp.Close()
                        conSQL.Close()
                        EnviaVentas = mensaje
                        Exit Function
                    End Try
                End If

            End While
            dp.Close()
        Catch ex As Exception
            mensaje = ex.ToString
        End Try
        ' The connection is closed only if it is still open.
        If conSQL.State = ConnectionState.Open Then
            conSQL.Close()
        End If
        EnviaVentas = mensaje
    End Function
End Class
