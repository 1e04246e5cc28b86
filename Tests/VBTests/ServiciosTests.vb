Imports System.Configuration
Imports System.Threading

' Through the head-office web services stand-in (stubs/webservices.py), whose store is on disk.
Public Class ServiciosTests

    ''' <summary>
    ''' MultipleActiveResultSets lets one connection keep several result sets open at once.
    ''' </summary>
    Private Const Cadena As String = "Data Source=127.0.0.1,1433;Initial Catalog=Risc;User ID=sa;Password=Risc;MultipleActiveResultSets=True"
    ''' <summary>
    ''' The local service keeps its data as files in this folder: Guarda writes the DataSets it will
    ''' return there, and files sent to it turn up under Recibidos or Convertidos.
    ''' </summary>
    Private Shared ReadOnly Almacen As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/data/ws")
    ''' <summary>
    ''' A six-digit number per test instance, used as branch, file name, folio offset and trigger
    ''' name, so data from other tests or runs is not matched.
    ''' </summary>
    Private ReadOnly clave As Integer = New Random().Next(100000, 999999)

    ' Runs the action with Herramientas' setting pointing at an address where no service answers.
    Private Shared Sub SinServicio(ByVal ajuste As String, ByVal accion As Action)
        ' My.MySettings is Friend to Herramientas, so its shared Default instance is reached by
        ' reflection; any Herramientas code reading the setting sees the change.
        Dim ajustes As ApplicationSettingsBase = CType(Type.GetType("Herramientas.My.MySettings, Herramientas").GetProperty("Default").GetValue(Nothing), ApplicationSettingsBase)
        Dim anterior As Object = ajustes(ajuste)
        ' Nothing answers on port 1, so each call made while this address is in place fails to
        ' connect.
        ajustes(ajuste) = "http://127.0.0.1:1/Servicio.asmx"
        Try
            accion()
        Finally
            ' Restored in Finally so that later tests reach the real address even when the action
            ' throws.
            ajustes(ajuste) = anterior
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first column of the first row, or Nothing for statements with no result set, so
    ''' it serves both queries and commands.
    ''' </summary>
    Private Shared Function Ejecuta(ByVal sql As String) As Object
        Using con As New SqlClient.SqlConnection(Cadena)
            con.Open()
            Return New SqlClient.SqlCommand(sql, con).ExecuteScalar()
        End Using
    End Function

    ' Puts a DataSet with these tables' rows into the stand-in's store for the operation.
    Private Sub Guarda(ByVal operacion As String, ByVal ParamArray filas()() As String)
        Dim ds As New DataSet
        For Each fila As String() In filas
            If Not ds.Tables.Contains(fila(0)) Then
                ds.Tables.Add(fila(0))
                For i As Integer = 1 To fila.Length - 1 Step 2
                    ds.Tables(fila(0)).Columns.Add(fila(i))
                Next
            End If
            Dim valores As New List(Of Object)
            ' Values sit at indexes 2, 4 and so on, after each column name.
            For i As Integer = 2 To fila.Length - 1 Step 2
                valores.Add(fila(i))
            Next
            ds.Tables(fila(0)).Rows.Add(valores.ToArray())
        Next
        Directory.CreateDirectory(Path.Combine(Almacen, operacion))
        ' The file name carries clave, so each test instance's data stays separate inside the
        ' operation's folder.
        ds.WriteXml(Path.Combine(Almacen, operacion, "VBTests_" & clave & ".xml"))
    End Sub

    <Fact>
    Public Sub Enviar_MandaLosPendientesYLosArchivaPorAnioYMes()
        Dim base As String = Path.Combine(Path.GetTempPath(), "VBTests_" & Guid.NewGuid().ToString("N"))
        Dim pendientes As String = Path.Combine(base, "Pendientes")
        Directory.CreateDirectory(pendientes)
        Dim nombre As String = "T" & clave & ".Risc"
        File.WriteAllText(Path.Combine(pendientes, nombre), "insert into R_Caja values (" & clave & ")")
        Dim envia As New Herramientas.EnviaArchivosRisc
        ' While Pendientes holds only the .Risc file, Enviar returns False.
        Assert.Equal(False, envia.Enviar(base, False))
        File.WriteAllText(Path.Combine(pendientes, "Prueba.Con"), "")
        ' With the service unreachable, the .Risc file must stay pending and Prueba.Con must be
        ' gone.
        SinServicio("Herramientas_WSRiscCorp_Service1", Sub() envia.Enviar(base, False))
        Assert.True(File.Exists(Path.Combine(pendientes, nombre)))
        Assert.False(File.Exists(Path.Combine(pendientes, "Prueba.Con")))
        ' Read before the real send, because the archive folder is named after this file's
        ' creation year and month.
        Dim creado As Date = File.GetCreationTime(Path.Combine(pendientes, nombre))
        envia.Enviar(base, True)
        Assert.True(File.Exists(Path.Combine(pendientes, "Prueba.Con")))
        Assert.True(File.Exists(Path.Combine(base, "Enviados", creado.Year.ToString(), creado.ToString("MM"), nombre)))
        ' A ConvierteArchivo from another test may already have moved it on.
        Dim recibido As String = Path.Combine(Almacen, "Recibidos", nombre)
        ' Looks in Convertidos when the file is no longer under Recibidos.
        If Not File.Exists(recibido) Then recibido = Path.Combine(Almacen, "Convertidos", nombre)
        Assert.Equal("insert into R_Caja values (" & clave & ")", File.ReadAllText(recibido))
    End Sub

    <Fact>
    Public Sub EnviaVentas_MandaCadaVentaEncoladaYLaQuita()
        ' Adding clave to the current maximum gives a folio that no existing row uses.
        Dim folio As Integer = CInt(Ejecuta("select isnull(max(fv_folio), 0) from r_folioventa")) + clave
        ' fv_transaccion is folio + 1, the value the R_Movimientos row below carries in
        ' M_Transaccion.
        Ejecuta("insert into r_folioventa (fv_folio, fv_transaccion, fv_tipotrans) values (" & folio & ", " & (folio + 1) & ", 'V')")
        Ejecuta("insert into R_CabVenta (CV_Suc, CV_Folio, CV_Total) values (" & clave & ", " & folio & ", 10)")
        Ejecuta("insert into R_DetVenta (DV_Suc, DV_Folio, DV_ClaveProd) values (" & clave & ", " & folio & ", 'A'), (" & clave & ", " & folio & ", 'B')")
        Ejecuta("insert into R_Pagos (P_Suc, P_Ticket, P_Importe) values (" & clave & ", " & folio & ", 10)")
        Ejecuta("insert into R_Movimientos (M_Suc, M_Transaccion, M_Folio) values (" & clave & ", " & (folio + 1) & ", 3)")
        Dim envia As New Herramientas.EnviaInfo
        ' A send with no service answering must leave the folio queued, as the count of 1 below
        ' checks.
        SinServicio("Herramientas_WsDorrevio_WsDorrevio", Sub() envia.EnviaVentas(clave, New SqlClient.SqlConnection(Cadena)))
        Assert.Equal(1, Ejecuta("select count(*) from r_folioventa where fv_folio = " & folio))
        ' The reply counts the rows sent per table: one header, the two detail lines A and B, one
        ' payment, and one movement matched by transaction folio + 1 although its M_Folio is 3.
        Assert.Equal("Recibido folio " & folio & ": R_CabVenta 1, R_DetVenta 2, R_Pagos 1, R_Movimientos 1", envia.EnviaVentas(clave, New SqlClient.SqlConnection(Cadena)))
        Assert.Equal(0, Ejecuta("select count(*) from r_folioventa where fv_folio = " & folio))
        ' A server that cannot be reached within the two-second timeout gives "-1".
        Assert.Equal("-1", envia.EnviaVentas(clave, New SqlClient.SqlConnection("Data Source=127.0.0.1,1;Connect Timeout=2")))
        ' A folio whose delete fails ends the run with the connection closed (the trigger is in
        ' SQLite's words, as the stand-in runs the SQL on SQLite).
        Ejecuta("insert into r_folioventa (fv_folio, fv_transaccion, fv_tipotrans) values (" & folio & ", " & (folio + 1) & ", 'V')")
        ' The trigger aborts only the delete of this folio, so sending works but removing it from
        ' the queue fails.
        Ejecuta("create trigger VBTests_" & clave & " before delete on r_folioventa when old.fv_folio = " & folio & " begin select raise(abort, 'no'); end")
        Dim conexion As New SqlClient.SqlConnection(Cadena)
        Try
            Assert.Equal("Error al Borrar Folio", envia.EnviaVentas(clave, conexion))
            Assert.Equal(ConnectionState.Closed, conexion.State)
        Finally
            ' Runs whatever the asserts do, so the trigger and the queued folio never reach other
            ' tests.
            Ejecuta("drop trigger VBTests_" & clave)
            Ejecuta("delete r_folioventa where fv_folio = " & folio)
        End Try
    End Sub

    <Fact>
    Public Sub LeerPedido_DaLasFilasDelPedido_TambienAsincrono()
        ' P1 has one header and one detail row, so its search finds 2, while P2 has only a header
        ' and finds 1.
        Guarda("LeerPedido", {"R_CabPedidos", "CP_Suc", clave, "CP_TipoPedido", "N", "CP_Folio", "P1", "CP_Total", "99"},
               {"R_CabPedidos", "CP_Suc", clave, "CP_TipoPedido", "N", "CP_Folio", "P2", "CP_Total", "5"},
               {"R_DetPedidos", "DP_Suc", clave, "DP_Folio", "P1", "DP_ClaveProd", "X1"})
        Dim ws As New Herramientas.WsDorrevio.WsDorrevio
        Dim ds As DataSet = Nothing
        ' ds is filled through the ByRef argument.
        Assert.Equal("Encontrados 2", ws.LeerPedido(clave, "N", "P1", ds))
        Assert.Equal("99", ds.Tables("R_CabPedidos").Rows.Item(0)("CP_Total"))
        Assert.Equal("X1", ds.Tables("R_DetPedidos").Rows.Item(0)("DP_ClaveProd"))
        Dim listo As New ManualResetEventSlim
        Dim argumentos As Herramientas.WsDorrevio.LeerPedidoCompletedEventArgs = Nothing
        ' The handler is attached before LeerPedidoAsync so the completion cannot be missed; it
        ' saves the arguments and releases the wait.
        AddHandler ws.LeerPedidoCompleted, Sub(s, e)
                                               argumentos = e
                                               listo.Set()
                                           End Sub
        ws.LeerPedidoAsync(clave, "N", "P2", Nothing)
        ' The wait is capped at 30 seconds so a lost reply fails the test instead of hanging it.
        Assert.True(listo.Wait(30000))
        Assert.Equal("Encontrados 1", argumentos.Result)
        Assert.Equal("5", argumentos.dsPedidoR.Tables("R_CabPedidos").Rows.Item(0)("CP_Total"))
        ' A folio with no stored rows answers "No encontrado".
        Assert.Equal("No encontrado", ws.LeerPedido(clave, "N", "P3", ds))
    End Sub

    <Fact>
    Public Sub LeerCabTraspasos_DaLosDeLaSucursal()
        ' The second header belongs to branch clave + 1, so only one is found for clave.
        Guarda("LeerCabTraspasos", {"R_CabTraspasos", "CT_Suc", clave, "CT_Folio", "7"}, {"R_CabTraspasos", "CT_Suc", clave + 1, "CT_Folio", "8"})
        Dim ds As DataSet = Nothing
        Assert.Equal("Encontrados 1", New Herramientas.WsDorrevio.WsDorrevio().LeerCabTraspasos(clave, ds))
        Assert.Equal("7", ds.Tables(0).Rows.Item(0)("CT_Folio"))
    End Sub

    <Fact>
    Public Sub LeeDetTraspasos_DaLasLineasDelTraspaso()
        ' Both lines share folio 7 but differ in DT_Origen, so asking for origin 3 returns only
        ' X1.
        Guarda("LeeDetTraspasos", {"R_DetTraspasos", "DT_Suc", clave, "DT_Origen", "3", "DT_Folio", "7", "DT_ClaveProd", "X1"},
               {"R_DetTraspasos", "DT_Suc", clave, "DT_Origen", "4", "DT_Folio", "7", "DT_ClaveProd", "X2"})
        Dim ds As DataSet = Nothing
        Assert.Equal("Encontrados 1", New Herramientas.WsDorrevio.WsDorrevio().LeeDetTraspasos(clave, 3, 7, ds))
        Assert.Equal("X1", ds.Tables(0).Rows.Item(0)("DT_ClaveProd"))
    End Sub

    <Fact>
    Public Sub ControlCierre_MandaElCierre()
        Dim cierre As New Herramientas.Estructuras.CtrlCierre
        cierre.Inicializa()
        cierre.intSuc = clave
        cierre.dblImporte = 250
        ' The DataSet is built by hand with typed columns, and CtrlCierre only supplies the
        ' values.
        Dim ds As New DataSet
        ds.Tables.Add("R_ControlCierre")
        ds.Tables(0).Columns.Add("CC_Suc", GetType(Integer))
        ds.Tables(0).Columns.Add("CC_Importe", GetType(Double))
        ds.Tables(0).Rows.Add(cierre.intSuc, cierre.dblImporte)
        ' The reply names the table and how many rows it received.
        Assert.Equal("Recibido: R_ControlCierre 1", New Herramientas.WsDorrevio.WsDorrevio().ControlCierre(ds))
    End Sub

End Class
