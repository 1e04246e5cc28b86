Imports E = Herramientas.Estructuras

Public Class EstructurasTests

    ' Column -> value literal of an "insert into T (cols) values (vals)" statement.
    Private Shared Function Valores(ByVal sql As String) As Dictionary(Of String, String)
        Dim partes As New List(Of List(Of String))
        Dim nivel As Integer = 0, enTexto As Boolean = False, actual As String = ""
        For Each c As Char In sql
            If c = "'"c Then enTexto = Not enTexto
            If enTexto OrElse (c <> "("c AndAlso c <> ")"c AndAlso c <> ","c) Then
                If nivel > 0 Then actual &= c
                Continue For
            End If
            If c = "("c Then
                nivel += 1
                If nivel = 1 Then partes.Add(New List(Of String)) : Continue For
            ElseIf c = ")"c Then
                nivel -= 1
            End If
            If nivel = 0 OrElse (nivel = 1 AndAlso c = ","c) Then
                partes(partes.Count - 1).Add(actual.Trim()) : actual = ""
            Else
                actual &= c
            End If
        Next
        Assert.Equal(partes(0).Count, partes(1).Count)
        Dim d As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For i As Integer = 0 To partes(0).Count - 1
            d(partes(0)(i)) = partes(1)(i)
        Next
        Return d
    End Function

    Private Shared Sub Revisa(ByVal sql As Object, ByVal ParamArray esperado() As String)
        Dim d As Dictionary(Of String, String) = Valores(CStr(sql))
        For i As Integer = 0 To esperado.Length - 1 Step 2
            Assert.Equal(esperado(i + 1), d(esperado(i)))
        Next
    End Sub

    <Fact>
    Public Sub CadaInsert_PoneCadaValorEnSuColumna()
        Dim fecha As New Date(2024, 3, 5, 9, 15, 0)
        Dim inv As New E.Inventario : inv.Inicializa() : inv.intSucursal = 7 : inv.strClaveProd = "P'1" : inv.dtUltimaVenta = fecha : inv.dblExistencia = 4.5
        Revisa(inv.CreaInsert(), "I_Suc", "7", "I_ClaveProd", "'P''1'", "I_FechaUltVenta", "convert(datetime,'5/3/2024 09:15:00',103)", "I_Existencia", "4.5")
        Dim cab As New E.VentasCab : cab.Inicializa() : cab.dblFolio = 15 : cab.strClaveVend = "CAJ" : cab.strClaveVendedor = "VEN" : cab.dblTotal = 116
        Revisa(cab.creaInsert(), "CV_Folio", "15", "CV_Cajero", "'CAJ'", "CV_ClaveVend", "'VEN'", "CV_Total", "116", "CV_Estatus", "'A'")
        Dim det As New E.VentasDet : det.Inicializa() : det.strClaveProd = "P1" : det.dblCantidad = 2 : det.dblCostoF = 30 : det.dblPorcenDesc = 10
        Revisa(det.CreaInsert(), "DV_ClaveProd", "'P1'", "DV_Cantidad", "2", "DV_Costo", "30", "DV_PorcenDesc", "10", "DV_Cargo", "1")
        Dim pag As New E.Pagos : pag.Inicializa() : pag.dblTicket = 15 : pag.strFormapag = "EF" : pag.dblCambio = 4
        Revisa(pag.CreaInsert(), "P_Ticket", "15", "P_FormaPag", "'EF'", "P_cambio", "4")
        Dim mov As New E.Movimiento : mov.Inicializa() : mov.strFechaDoc = "05/03/2024" : mov.strFecha = "06/03/2024" : mov.boolVenta = True : mov.dblTransaccion = 77
        Revisa(mov.CreaInsert(), "M_FechaDoc", "'05/03/2024'", "M_Fecha", "'06/03/2024'", "M_Venta", "1", "M_Transaccion", "77", "M_Signo", "'-'")
        Dim dc As New E.DevolucionCab : dc.Inicializa() : dc.dtFecha = fecha : dc.strHora = "10:20:30" : dc.dblTicket = 15
        Revisa(dc.CreaInsert(), "CD_Fecha", "convert(datetime,'5/3/2024 10:20:30',103)", "CD_FolioTicket", "15")
        Dim dd As New E.DevolucionDet : dd.Inicializa() : dd.strClaveProd = "P1" : dd.boolCargo = False : dd.dblTransaccion = 9
        Revisa(dd.CreaInsert(), "DD_ClaveProd", "'P1'", "DD_Cargo", "0", "DD_Transaccion", "9")
        Dim caja As New E.MovimientoCaja : caja.Inicializa() : caja.strClaveMov = "RET" : caja.dblTotal = 50
        Revisa(caja.CreaInsert(), "C_ClaveMov", "'RET'", "C_Total", "50", "C_Signo", "'+'")
        Dim cc As New E.CtrlCierre : cc.Inicializa() : cc.dblImporte = 100 : cc.strUsuario = "U1" : cc.dblOtraTR = 3
        Revisa(cc.CreaInsert(), "CC_Importe", "'100'", "CC_usuario", "'U1'", "CC_OtraCap", "'3'")
        Dim cot As New E.Cotizacón : cot.Inicializa() : cot.dtFecha = fecha : cot.strHora = "09:15:00" : cot.strDescri = "Caja" : cot.dblCostoF = 8
        Revisa(cot.GetInsert(Nothing), "C_Fecha", "Convert(datetime,'05/03/2024 09:15:00',103)", "C_Descri", "'Caja'", "C_CostoF", "8")
        Dim pc As New E.PedidosCab : pc.inicializa() : pc.strFolio = "F1" : pc.strTipoPedido = "N" : pc.dlbTransaccion = 12
        Revisa(pc.creaInsert(), "CP_Folio", "'F1'", "CP_TipoPedido", "'N'", "CP_Transaccion", "12")
        Dim pd As New E.PedidosDet : pd.Inicializa() : pd.strFolio = "F1" : pd.dtFecha = "05/03/2024" : pd.dblEmbalaje = 6 : pd.dblMaximo = 40
        Revisa(pd.creaInsert(), "DP_Fecha", "'05/03/2024'", "DP_embalaje", "6", "DP_Maximo", "40")
    End Sub

End Class
