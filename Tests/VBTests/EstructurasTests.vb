Imports E = Herramientas.Estructuras

''' <summary>
''' Each insert text built by Herramientas.Estructuras is run on a local SQL Server and its row is
''' read back, so one check covers both that the SQL runs and which field lands in which column.
''' </summary>
Public Class EstructurasTests

    ''' <summary>
    ''' The inserts and the read-backs all use this one database, so it must be reachable and
    ''' already hold the R_ tables.
    ''' </summary>
    Private Const Cadena As String = "Data Source=127.0.0.1,1433;Initial Catalog=Risc;User ID=sa;Password=Risc"

    ' Runs the statement, reads its row back by the key column and compares each named column.
    Private Shared Sub Revisa(ByVal sql As Object, ByVal tabla As String, ByVal clave As String, ByVal ParamArray esperado() As String)
        Using con As New SqlClient.SqlConnection(Cadena)
            con.Open()
            ' Exactly one affected row is required, so text that inserts nothing or several rows
            ' fails before the read-back.
            Assert.Equal(1, New SqlClient.SqlCommand(CStr(sql), con).ExecuteNonQuery())
            Dim leido As New DataTable
            ' Only the key value is a parameter; the table and column names are joined into the
            ' text, so they must be names written in the test.
            Dim da As New SqlClient.SqlDataAdapter("select * from " & tabla & " where " & clave & " = @clave", con)
            ' The key is always Marca, so each insert must put Marca into the column passed as
            ' clave; rows left by other runs carry another Marca and are not matched.
            da.SelectCommand.Parameters.AddWithValue("@clave", Marca)
            da.Fill(leido)
            Assert.Equal(1, leido.Rows.Count)
            ' esperado holds column and text pairs, with items 0 and 1 as the first pair and 2 and
            ' 3 as the next, so an odd count throws on the last name.
            For i As Integer = 0 To esperado.Length - 1 Step 2
                ' Invariant culture keeps the decimal point, so 4.5 is read back as "4.5" on any
                ' machine.
                Assert.Equal(esperado(i + 1), Convert.ToString(leido.Rows(0)(esperado(i)), Globalization.CultureInfo.InvariantCulture))
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Sixteen hex characters from a new GUID, fixed for the whole run because the field is Shared;
    ''' each insert puts it in a different column.
    ''' </summary>
    Private Shared ReadOnly Marca As String = Guid.NewGuid().ToString("N").Substring(0, 16)

    <Fact>
    Public Sub CadaInsert_GuardaCadaValorEnSuColumna()
        ' Date columns are compared as text in year-month-day hour:minute:second form.
        Dim fecha As New Date(2024, 3, 5, 9, 15, 0)
        ' Inicializa comes before the assignments, so the columns the test leaves alone take
        ' whatever it sets.
        Dim inv As New E.Inventario : inv.Inicializa() : inv.intSucursal = 7 : inv.strClaveProd = Marca : inv.dtUltimaVenta = fecha : inv.dblExistencia = 4.5
        ' Field and column names differ (intSucursal goes to I_Suc, dtUltimaVenta to
        ' I_FechaUltVenta), so these pairs record the mapping.
        Revisa(inv.CreaInsert(), "R_Inventario", "I_ClaveProd", "I_Suc", "7", "I_FechaUltVenta", "2024-03-05 09:15:00", "I_Existencia", "4.5")
        ' The apostrophe in the customer name must survive inside the SQL text, and CV_Estatus is
        ' expected as A without being assigned, so it comes from Inicializa or from the insert.
        Dim cab As New E.VentasCab : cab.Inicializa() : cab.strReferencia = Marca : cab.dblFolio = 15 : cab.strCliente = "O'Brien" : cab.strClaveVend = "CAJ" : cab.strClaveVendedor = "VEN" : cab.dblTotal = 116
        Revisa(cab.creaInsert(), "R_CabVenta", "CV_Referencia", "CV_Folio", "15", "CV_Cliente", "O'Brien", "CV_Cajero", "CAJ", "CV_ClaveVend", "VEN", "CV_Total", "116", "CV_Estatus", "A")
        Dim det As New E.VentasDet : det.Inicializa() : det.strClaveProd = Marca : det.dblCantidad = 2 : det.dblCostoF = 30 : det.dblPorcenDesc = 10
        ' DV_Cargo is expected as 1 although the test never sets it.
        Revisa(det.CreaInsert(), "R_DetVenta", "DV_ClaveProd", "DV_Cantidad", "2", "DV_Costo", "30", "DV_PorcenDesc", "10", "DV_Cargo", "1")
        Dim pag As New E.Pagos : pag.Inicializa() : pag.strDocto = Marca : pag.dblTicket = 15 : pag.strFormapag = "EF" : pag.dblCambio = 4
        Revisa(pag.CreaInsert(), "R_Pagos", "P_Docto", "P_Ticket", "15", "P_FormaPag", "EF", "P_cambio", "4")
        ' These date fields are strings and are compared back exactly as given.
        Dim mov As New E.Movimiento : mov.Inicializa() : mov.strDocumento = Marca : mov.strFechaDoc = "05/03/2024" : mov.strFecha = "06/03/2024" : mov.boolVenta = True : mov.dblTransaccion = 77
        ' True is stored as 1, and M_Signo is expected as "-" without being assigned.
        Revisa(mov.CreaInsert(), "R_Movimientos", "M_Documento", "M_FechaDoc", "05/03/2024", "M_Fecha", "06/03/2024", "M_Venta", "1", "M_Transaccion", "77", "M_Signo", "-")
        Dim dc As New E.DevolucionCab : dc.Inicializa() : dc.strObservaciones = Marca : dc.dtFecha = fecha : dc.strHora = "10:20:30" : dc.dblTicket = 15
        ' CD_Fecha takes the day from dtFecha but the time from strHora: fecha is at 09:15, yet
        ' 10:20:30 is expected.
        Revisa(dc.CreaInsert(), "R_CabDevoluciones", "CD_Observaciones", "CD_Fecha", "2024-03-05 10:20:30", "CD_FolioTicket", "15")
        Dim dd As New E.DevolucionDet : dd.Inicializa() : dd.strClaveProd = Marca : dd.boolCargo = False : dd.dblTransaccion = 9
        ' False is stored as 0.
        Revisa(dd.CreaInsert(), "R_DetDevoluciones", "DD_ClaveProd", "DD_Cargo", "0", "DD_Transaccion", "9")
        Dim caja As New E.MovimientoCaja : caja.Inicializa() : caja.strObservaciones = Marca : caja.strClaveMov = "RET" : caja.dblTotal = 50
        ' C_Signo is expected as "+" without being assigned.
        Revisa(caja.CreaInsert(), "R_Caja", "C_Observaciones", "C_ClaveMov", "RET", "C_Total", "50", "C_Signo", "+")
        ' dblTarjetasC is set to 9 before Inicializa, and CC_TarjetaC is expected as 0, which
        ' shows Inicializa overwrites values set earlier.
        Dim cc As New E.CtrlCierre : cc.dblTarjetasC = 9 : cc.Inicializa() : cc.strUsuario = Marca : cc.dtFecha = fecha : cc.strHora = "09:15:00" : cc.dblImporte = 100 : cc.dblOtraTR = 3
        ' dblOtraTR lands in CC_OtraCap.
        Revisa(cc.CreaInsert(), "R_ControlCierre", "CC_Usuario", "CC_Fecha", "2024-03-05 09:15:00", "CC_Importe", "100", "CC_OtraCap", "3", "CC_TarjetaC", "0")
        Dim cot As New E.Cotizacón : cot.Inicializa() : cot.strDescri = Marca : cot.dtFecha = fecha : cot.strHora = "09:15:00" : cot.dblCostoF = 8
        ' Cotizacón builds its text through GetInsert, called with Nothing, rather than
        ' CreaInsert.
        Revisa(cot.GetInsert(Nothing), "R_Cotizaciones", "C_Descri", "C_Fecha", "2024-03-05 09:15:00", "C_CostoF", "8")
        Dim pc As New E.PedidosCab : pc.inicializa() : pc.strFolio = Marca : pc.strTipoPedido = "N" : pc.dlbTransaccion = 12
        Revisa(pc.creaInsert(), "R_CabPedidos", "CP_Folio", "CP_TipoPedido", "N", "CP_Transaccion", "12")
        ' dtFecha is given text here, and DP_Fecha is compared as that same text.
        Dim pd As New E.PedidosDet : pd.Inicializa() : pd.strFolio = Marca : pd.dtFecha = "05/03/2024" : pd.dblEmbalaje = 6 : pd.dblMaximo = 40
        Revisa(pd.creaInsert(), "R_DetPedidos", "DP_Folio", "DP_Fecha", "05/03/2024", "DP_embalaje", "6", "DP_Maximo", "40")
    End Sub

End Class
