''' <summary>
''' Holds record layouts for sales, returns, payments, stock and cash moves, closings, quotes,
''' inventory and orders. Each layout is a structure with public fields, an Inicializa routine that
''' sets defaults, and a method that turns the current field values into one T-SQL INSERT statement.
''' The caller fills the fields and runs the returned string elsewhere; nothing here executes SQL.
''' Every text value goes through the shared helper Texto before it is placed between single quotes.
''' Where a Date field is used, it is rebuilt as day/month/year text and read back with CONVERT
''' style 103.
''' </summary>
Public Class Estructuras

    ''' <summary>
    ''' Every insert builder uses this helper. It returns "" for Nothing and otherwise doubles each
    ''' apostrophe, so the value can sit inside a single-quoted T-SQL literal. For example, a'b
    ''' becomes a''b, which the server reads back as a'b.
    ''' </summary>
    Private Shared Function Texto(ByVal valor As String) As String
        ' A structure whose Inicializa was never called holds Nothing in its String fields. This
        ' early return makes those fields insert as an empty literal '' instead of failing on
        ' Replace.
        If valor Is Nothing Then Return ""
        ' Only apostrophes are doubled. Any other character passes through unchanged into the
        ' literal.
        Return valor.Replace("'", "''")
    End Function

#Region "Estructuras"

    ''' <summary>
    ''' Inventory record for R_Inventario: a product code, four last-activity timestamps, and
    ''' opening, current and cost quantities.
    ''' </summary>
    Public Structure Inventario
        ''' <summary>
        ''' intEmpresa and intSucursal are declared String despite their prefix. The numeric 0 from
        ''' Inicializa is stored as the text "0". CreaInsert writes both unquoted, so their text
        ''' lands in the statement as a bare SQL value.
        ''' </summary>
        Public intEmpresa As String
        Public intSucursal As String
        Public strClaveProd As String
        Public dtUltimoMov As Date
        Public dtUltimaVenta As Date
        Public dtUltimaCompra As Date
        Public dtUltimoCorte As Date
        Public dblExistenciaIniMes As Double
        Public dblExistenciaIniCorte As Double
        Public dblExistencia As Double
        Public dblCostos As Double

        ''' <summary>
        ''' All four timestamps receive separate reads of Date.Now. A record inserted straight after
        ''' Inicializa therefore carries the same moment, to the second, in every date column.
        ''' </summary>
        Public Sub Inicializa()
            intEmpresa = 0
            intSucursal = 0
            strClaveProd = ""
            dtUltimoMov = Date.Now
            dtUltimaVenta = Date.Now
            dtUltimaCompra = Date.Now
            dtUltimoCorte = Date.Now
            dblExistenciaIniMes = 0
            dblExistenciaIniCorte = 0
            dblExistencia = 0
            dblCostos = 0
        End Sub


        ''' <summary>
        ''' No return type is declared, so the finished String comes back as Object. Each Date is
        ''' rebuilt as d/m/yyyy hh:mm:ss with no zero padding and wrapped in convert(datetime, ...,
        ''' 103). Style 103 is the day-first format, so day and month are read in that order.
        ''' </summary>
        Public Function CreaInsert()

            Dim strFechaUMov As String
            Dim strFechaUV As String
            Dim strFechaUCom As String
            Dim strFechaUCor As String
            Dim str As String

            ' TimeOfDay.ToString gives hh:mm:ss, followed by fractional seconds when there are
            ' any, and Substring(0, 8) keeps only hh:mm:ss. For example, day 5, month 7 at
            ' 14:05:09.25 gives "5/7/yyyy 14:05:09", where yyyy is the four-digit year.
            strFechaUMov = dtUltimoMov.Day.ToString().Trim() & "/" & dtUltimoMov.Month.ToString.Trim() & "/" & dtUltimoMov.Year.ToString.Trim() & " " & dtUltimoMov.TimeOfDay.ToString().Substring(0, 8)
            strFechaUV = dtUltimaVenta.Day.ToString.Trim() & "/" & dtUltimaVenta.Month.ToString.Trim & "/" & dtUltimaVenta.Year.ToString.Trim() & " " & dtUltimaVenta.TimeOfDay.ToString().Substring(0, 8)
            strFechaUCom = dtUltimaCompra.Day.ToString.Trim() & "/" & dtUltimaCompra.Month.ToString.Trim & "/" & dtUltimaCompra.Year.ToString.Trim & " " & dtUltimaCompra.TimeOfDay.ToString().Substring(0, 8)
            strFechaUCor = dtUltimoCorte.Day.ToString.Trim() & "/" & dtUltimoCorte.Month.ToString.Trim & "/" & dtUltimoCorte.Year.ToString.Trim & " " & dtUltimoCorte.TimeOfDay.ToString().Substring(0, 8)
            str = ""


            ' Values follow the column list one to one: company, branch, quoted product code, four
            ' converted dates, then the four numbers unquoted. The product code is trimmed before
            ' its apostrophes are doubled.
            str = "Insert into R_Inventario (I_Empresa, I_Suc, I_ClaveProd, I_FechaUltMov, I_FechaUltVenta, I_FechaUltCom, I_FechaUltCorte,I_ExisIniMes, I_ExisIniCorte, I_Existencia, I_Costos) " & _
                         "Values(" & intEmpresa.ToString().Trim() & "," & intSucursal.ToString().Trim() & ",'" & Texto(strClaveProd.ToString().Trim()) & "',convert(datetime,'" & _
                         strFechaUMov & "',103), convert(datetime,'" & strFechaUV & "',103), convert(datetime,'" & strFechaUCom & "',103), convert(datetime,'" & strFechaUCor & "',103)," & _
                         dblExistenciaIniMes.ToString.Trim() & "," & dblExistenciaIniCorte.ToString.Trim() & "," & dblExistencia.ToString.Trim() & "," & dblCostos.ToString.Trim() & ")"
            Return str
        End Function
    End Structure


    ''' <summary>
    ''' Sale header record for R_CabVenta. It carries the ticket totals, who sold and who cashed it,
    ''' and the transaction and reference data.
    ''' </summary>
    Public Structure VentasCab
        Public intEmpresa As Integer
        Public intSuc As Integer
        Public dblFolio As Double
        Public strFecha As String
        Public dtFecha As Date
        Public strHora As String
        Public strCliente As String
        Public dblSubtotal As Double
        Public dblDescuento As Double
        Public dblIva As Double
        Public dblTotal As Double
        Public dblImpPagado As Double
        Public strClaveVend As String
        Public strUsuario As String
        Public strPC As String
        ''' <summary>
        ''' These two fields are private, so Inicializa is the only code that sets them. After
        ''' Inicializa, CV_Factura is written as '' and CV_Estatus as 'A'. Without Inicializa both
        ''' are Nothing, and Texto turns each into ''.
        ''' </summary>
        Private strFactura As String
        Private strStatus As String
        Public strClaveVendedor As String
        ''' <summary>
        ''' This field is declared Object. Inicializa stores "", and creaInsert passes it through
        ''' Convert.ToString, which gives an empty string for Nothing, before quoting it.
        ''' </summary>
        Public strTipoVend As Object
        Public dblTransaccion As Double
        Public strReferencia As String
        Public strTipoRef As String
        Public intPrimeraCompra As Integer

        ''' <summary>
        ''' CV_Fecha is filled from strFecha as plain quoted text, with no CONVERT. The caller
        ''' decides its format, and Inicializa leaves it empty.
        ''' </summary>
        Public Sub Inicializa()
            intEmpresa = 0
            intSuc = 0
            dblFolio = 0
            strFecha = ""
            strCliente = ""
            dblSubtotal = 0
            dblDescuento = 0
            dblIva = 0
            dblTotal = 0
            dblImpPagado = 0
            strClaveVend = ""
            strUsuario = ""
            strPC = ""
            strFactura = ""
            strStatus = "A"
            strClaveVendedor = ""
            strTipoVend = ""
            dblTransaccion = 0
            strTipoRef = ""
            strReferencia = ""
            intPrimeraCompra = 0
        End Sub
        
        ''' <summary>
        ''' Returns Object holding the string. Note the mapping: strClaveVend fills CV_Cajero, while
        ''' strClaveVendedor fills CV_ClaveVend. The 21 values follow the 21 listed columns in
        ''' order, and intPrimeraCompra closes the list unquoted.
        ''' </summary>
        Public Function creaInsert()
            Dim str As String = ""
            str = "insert into R_CabVenta (CV_Empresa, CV_Suc, CV_Folio, CV_Fecha, CV_Cliente, CV_Subtotal, CV_Descuento, CV_Iva, CV_Total, CV_Cajero, CV_Usuario, CV_PC, CV_Factura, CV_ImpPagado, CV_Estatus, CV_ClaveVend, CV_Transaccion, CV_TipoRef, CV_Referencia, CV_TipoVend, CV_PrimeraCompra"
            str += ") values("
            str += intEmpresa.ToString.Trim & "," & intSuc.ToString.Trim & "," & dblFolio.ToString().Trim & ",'" & Texto(strFecha) & "'" & ",'" & Texto(strCliente) & "', " & _
            dblSubtotal.ToString.Trim & "," & dblDescuento.ToString.Trim & "," & dblIva.ToString.Trim & "," & dblTotal.ToString.Trim & ",'" & Texto(strClaveVend) & "','" & Texto(strUsuario) & _
            "','" & Texto(strPC) & "','" & Texto(strFactura) & "'," & dblImpPagado.ToString.Trim & ",'" & Texto(strStatus) & "','" & Texto(strClaveVendedor) & "'," & dblTransaccion.ToString.Trim & "," & "'" & Texto(strTipoRef) & "','" & Texto(strReferencia) & "','" + Texto(Convert.ToString(strTipoVend)) + "'," + intPrimeraCompra.ToString() + ")"
            Return str
        End Function
    End Structure

    ''' <summary>
    ''' Sale line record for R_DetVenta. It shares the intEmpresa, intSuc, dblFolio and
    ''' dblTransaccion fields with VentasCab and adds product, quantity, price, tax, discount and
    ''' promotion data.
    ''' </summary>
    Public Structure VentasDet
        Public intEmpresa As Integer
        Public intSuc As Integer
        Public dblFolio As Double
        Public strFecha As String
        Public dtFecha As Date
        Public strHora As String
        Public strCliente As String
        Public strClaveProd As String
        Public dblCantidad As Double
        Public dblPrecio As Double
        Public intPorcenIva As Integer
        Public dblSubTotal As Double
        Public dblDescuento As Double
        Public dblIva As Double
        Public dblTotal As Double
        Public dblPorcenDesc As Double
        Public dblCostoF As Double

        Public strClaveProm As String
        ''' <summary>
        ''' Written to DV_Cargo as 1 or 0. Inicializa sets it to True, so a line carries 1 unless
        ''' the caller clears it.
        ''' </summary>
        Public boolCargo As Boolean
        Public dblCanDev As Double
        Public intSecuencia As Integer
        Public strArea As String
        Public dblPeso As Double
        Public dblTransaccion As Double
        Public intVentaEspecial As Integer
        Public intEstadoPuntos As Integer

        Public Sub Inicializa()
            intEmpresa = 0
            intSuc = 0
            dblFolio = 0
            strFecha = ""
            strCliente = ""
            strClaveProd = ""
            dblCantidad = 0
            dblPrecio = 0
            dblCostoF = 0
            intPorcenIva = 0
            dblSubTotal = 0
            dblPorcenDesc = 0
            dblDescuento = 0
            dblIva = 0
            dblTotal = 0
            strClaveProm = ""
            boolCargo = True
            dblCanDev = 0
            intSecuencia = 0
            strArea = ""
            dblPeso = 0
            dblTransaccion = 0
            intVentaEspecial = 0
            intEstadoPuntos = 0
        End Sub

        ''' <summary>
        ''' Mapping notes: dblPorcenDesc, dblCostoF and intVentaEspecial go to DV_PorcenDesc,
        ''' DV_Costo and DV_Especial, placed after DV_Transaccion to match the column list. dblFolio
        ''' and dblIva are concatenated directly, which gives the same text as ToString.
        ''' </summary>
        Public Function CreaInsert()
            Dim str As String = ""
            str = "insert into R_DetVenta (DV_Empresa, DV_Suc, DV_Folio, DV_Fecha, DV_Cliente, DV_ClaveProd, DV_Cantidad, DV_Precio, DV_PorcenIva, DV_Subtotal, DV_Descuento, DV_Iva, DV_Total, DV_ClaveProm, DV_Cargo, DV_Secuencia, DV_Area, DV_Peso, DV_Transaccion, DV_PorcenDesc, DV_Costo,DV_Especial,DV_EstadoPuntos) values("
            str = str & intEmpresa.ToString & "," & intSuc.ToString & "," & dblFolio & ",'" & _
            Texto(strFecha) & "', '" & Texto(strCliente) & "','" & Texto(strClaveProd) & "'," & dblCantidad.ToString & "," & dblPrecio.ToString & "," & intPorcenIva.ToString & "," & _
            dblSubTotal.ToString & "," & dblDescuento.ToString & "," & dblIva & "," & dblTotal.ToString & ",'" & Texto(strClaveProm) & "'," & If(boolCargo = True, "1", "0") & "," & intSecuencia.ToString & ",'" & Texto(strArea.ToString) & "'," & dblPeso.ToString & "," & dblTransaccion.ToString & "," & dblPorcenDesc.ToString & "," & dblCostoF.ToString & "," & intVentaEspecial.ToString.Trim & "," & intEstadoPuntos.ToString & ")"
            Return str
        End Function

    End Structure

    ''' <summary>
    ''' Payment record for R_Pagos. It holds payment form, bank, document, amount, amount paid and
    ''' change, plus the ticket number it belongs to.
    ''' </summary>
    Public Structure Pagos
        Public intEmpresa As Integer
        Public intSuc As Integer
        Public intEstadoPuntos As Integer
        Public dblFolio As Double
        Public dtFecha As Date
        Public strHora As String
        Public strFecha As String
        Public dblTicket As Double
        Public strFormapag As String
        Public strBanco As String
        Public strDocto As String
        Public dblImporte As Double
        Public dblTransaccion As Double
        Public dblPagado As Double
        Public dblCambio As Double
        Public strOrigen As String
        Public strTarjetaCl As String

        Public Sub Inicializa()
            intEmpresa = 0
            intSuc = 0
            dblFolio = 0
            strFecha = ""
            dblTicket = 0
            strFormapag = ""
            strBanco = ""
            strDocto = ""
            dblImporte = 0
            dblTransaccion = 0
            dblPagado = 0
            dblCambio = 0
            strOrigen = ""
            intEstadoPuntos = 0
            strTarjetaCl = ""
        End Sub

        ''' <summary>
        ''' Fifteen values follow the fifteen columns. Text fields are quoted through Texto, and
        ''' dblTicket and the amounts stay unquoted. strTarjetaCl closes the list as a quoted value.
        ''' </summary>
        Public Function CreaInsert()
            Dim str As String = ""
            str = "insert into R_Pagos (P_Empresa, P_Suc, P_Folio, P_Fecha, P_Ticket, P_FormaPag, P_Banco, P_Docto, P_Importe, P_Transaccion, P_Pagado, P_cambio,P_Origen,P_EstadoPuntos,P_TarjetaCL) values("
            str = str & intEmpresa.ToString & "," & intSuc.ToString & "," & dblFolio & ",'" & _
            Texto(strFecha) & "', " & dblTicket.ToString & ",'" & Texto(strFormapag) & "','" & Texto(strBanco) & "','" & Texto(strDocto) & "'," & dblImporte.ToString & "," & dblTransaccion.ToString & "," & dblPagado.ToString & "," & dblCambio.ToString & ",'" & Texto(strOrigen) & "'," & intEstadoPuntos.ToString & ",'" & Texto(strTarjetaCl) & "')"
            Return str
        End Function
    End Structure

    ''' <summary>
    ''' Stock movement record for R_Movimientos. It holds the movement code, documents, the customer
    ''' or supplier, the product with its sign and amounts, and the traspaso, compra and venta
    ''' flags.
    ''' </summary>
    Public Structure Movimiento
        Public intEmpresa As Integer
        Public intSuc As Integer
        Public dblFolio As Double
        Public strClaveMov As String
        Public strDocumento As String
        Public strReferencia As String
        Public strFechaDoc As String
        Public strFecha As String
        Public dtFecha As Date
        Public strHora As String
        Public strTipoDest As String
        Public strClaveCliente As String
        Public strClaveProvee As String
        Public strClaveProd As String
        Public strSigno As String
        Public dblCantidad As Double
        Public dblPrecio As Double
        Public intPorcenIva As Integer
        Public dblSubTotal As Double
        Public dblDescuento As Double
        Public dblIva As Double
        Public dblTotal As Double
        Public intSucRef As Integer
        Public strUsuario As String
        Public strPC As String
        Public boolTraspaso As Boolean
        Public boolCompra As Boolean
        Public boolVenta As Boolean
        Public dblTransaccion As Double
        Public intVentaEspecial As Integer

        Public Sub Inicializa()
            intEmpresa = 0
            intSuc = 0
            dblFolio = 0
            strClaveMov = ""
            strDocumento = ""
            strReferencia = ""
            strFechaDoc = ""
            strTipoDest = ""
            strClaveCliente = ""
            strClaveProvee = ""
            strClaveProd = ""
            ' Inicializa defaults the sign to "-". The sign is written as quoted text into
            ' M_Signo.
            strSigno = "-"
            dblCantidad = 0
            dblPrecio = 0
            intPorcenIva = 0
            dblSubTotal = 0
            dblDescuento = 0
            dblIva = 0
            dblTotal = 0
            intSucRef = 0
            strUsuario = ""
            strPC = ""
            boolTraspaso = False
            boolCompra = False
            boolVenta = False
            dblTransaccion = 0
            strFecha = ""
            intVentaEspecial = 0
        End Sub

        ''' <summary>
        ''' Returns Object holding the string. The three Boolean flags become 1 or 0, and intSuc is
        ''' concatenated through implicit conversion. M_Fecha takes strFecha near the end of the
        ''' list, after M_Transaccion, not next to M_FechaDoc.
        ''' </summary>
        Public Function CreaInsert()
            Dim str As String = "insert into R_Movimientos (M_Empresa, M_Suc, M_Folio, M_ClaveMov, M_Documento, M_Referencia, M_FechaDoc, M_TipoDest, M_ClaveCte, M_ClaveProvee, M_ClaveProd, M_Signo, M_Cantidad, M_Precio, M_Porceniva, M_Subtotal, M_Descuento, M_Iva, M_Total, M_SucRef, M_Usuario, M_PC, M_Traspaso, M_Compra, M_Venta, M_Transaccion, M_Fecha, M_VentaEspecial) values ("
            str = str & intEmpresa.ToString & "," & intSuc & "," & dblFolio.ToString & ",'" & Texto(strClaveMov) & "', '" & Texto(strDocumento) & "','" & Texto(strReferencia) & "','" & Texto(strFechaDoc) & "','" & Texto(strTipoDest) & "','" & Texto(strClaveCliente) & "','" & Texto(strClaveProvee) & "','" & Texto(strClaveProd) & "','" & Texto(strSigno) & "'," & dblCantidad.ToString & "," & dblPrecio.ToString & "," & _
            intPorcenIva.ToString & "," & dblSubTotal.ToString & "," & dblDescuento.ToString & "," & dblIva.ToString & "," & dblTotal.ToString & "," & intSucRef.ToString & ",'" & Texto(strUsuario) & "','" & Texto(strPC) & "'," & If(boolTraspaso, "1", "0") & "," & If(boolCompra, "1", "0") & "," & If(boolVenta, "1", "0") & "," & dblTransaccion.ToString & ",'" & Texto(strFecha) & "'," & intVentaEspecial.ToString.Trim & ")"

            Return str
        End Function
    End Structure

    ''' <summary>
    ''' Return header record for R_CabDevoluciones. It references the original ticket through
    ''' dblTicket and records the concept and observations.
    ''' </summary>
    Public Structure DevolucionCab
        Public intEmpresa As Integer
        Public intSucursal As Integer
        Public dblFolio As Double
        Public dtFecha As Date
        Public strHora As String
        Public dblTicket As Double
        Public strCliente As String
        Public dblSubtotal As Double
        Public dblDescuento As Double
        Public dblIva As Double
        Public dblTotal As Double
        Public strUsuario As String
        Public strPC As String
        Public strUserVenta As String
        Public strClaveConcep As String
        Public strObservaciones As String
        Public dblTransaccion As Double

        ''' <summary>
        ''' Stamps the current time into dtFecha and strHora, with strHora trimmed to hh:mm:ss as
        ''' elsewhere. strPC is set to Environment.MachineName, so the workstation name is recorded
        ''' without caller input.
        ''' </summary>
        Public Sub Inicializa()
            intEmpresa = 0
            intSucursal = 0
            dblFolio = 0
            dtFecha = Date.Now
            strHora = Date.Now.TimeOfDay.ToString.Substring(0, 8)
            dblTicket = 0
            strCliente = ""
            dblSubtotal = 0
            dblDescuento = 0
            dblIva = 0
            dblTotal = 0
            strUsuario = ""
            strPC = Environment.MachineName
            strUserVenta = ""
            strClaveConcep = ""
            strObservaciones = ""
            dblTransaccion = 0
        End Sub

        ''' <summary>
        ''' The date text joins dtFecha's day, month and year with the strHora string. If a caller
        ''' changes dtFecha but not strHora, the time still comes from Inicializa. dblTicket is
        ''' written to CD_FolioTicket.
        ''' </summary>
        Public Function CreaInsert()
            Dim strfecha As String
            Dim str As String

            strfecha = dtFecha.Day.ToString.Trim() & "/" & dtFecha.Month.ToString.Trim() & "/" & dtFecha.Year.ToString.Trim() & " " & strHora
            str = ""

            str = "insert into R_CabDevoluciones (CD_Empresa, CD_Suc, CD_Folio, CD_Fecha, CD_FolioTicket, CD_Cliente, CD_SubTotal, CD_Descuento, CD_Iva, CD_Total, CD_Usuario, CD_PC, CD_UserVenta, CD_ClaveConcep, CD_Observaciones, CD_Transaccion) values ("
            ' The date text itself goes through Texto before CONVERT style 103. dblTransaccion is
            ' concatenated directly as the last value.
            str = str & intEmpresa.ToString & "," & intSucursal.ToString & "," & dblFolio.ToString & ",convert(datetime,'" & Texto(strfecha) & "',103)," & dblTicket.ToString & ",'" & Texto(strCliente) & "'," & dblSubtotal.ToString & "," & dblDescuento.ToString & "," & dblIva.ToString & "," & dblTotal.ToString & ",'" & Texto(strUsuario) & "','" & Texto(strPC) & "','" & Texto(strUserVenta) & "','" & Texto(strClaveConcep) & "','" & Texto(strObservaciones) & "'," & dblTransaccion & ")"
            Return str

        End Function

    End Structure

    ''' <summary>
    ''' Return line record for R_DetDevoluciones. It builds its date the same way as DevolucionCab,
    ''' from dtFecha plus strHora.
    ''' </summary>
    Public Structure DevolucionDet
        'Detalle de las devoluciones
        Public intEmpresa As Integer
        Public intSucursal As Integer
        Public dblFolio As Double
        Public dtFecha As Date
        Public strHora As String
        Public dblTicket As Double
        Public strClaveProd As String
        Public dblCantidad As Double
        Public dblPrecio As Double
        Public intPorcenIva As Integer
        Public dblSubTotal As Double
        Public dblDescuento As Double
        Public dblIva As Double
        Public dblTotal As Double
        Public strClaveProm As String
        ''' <summary>
        ''' Written as 1 or 0 into DD_Cargo. Inicializa sets it to True.
        ''' </summary>
        Public boolCargo As Boolean
        Public dblTransaccion As Double


        Public Sub Inicializa()
            intEmpresa = 0
            intSucursal = 0
            dblFolio = 0
            dtFecha = Date.Now
            strHora = Date.Now.TimeOfDay.ToString.Substring(0, 8)
            dblTicket = 0
            strClaveProd = ""
            dblCantidad = 0
            dblPrecio = 0
            intPorcenIva = 0
            dblSubTotal = 0
            dblDescuento = 0
            dblIva = 0
            dblTotal = 0
            strClaveProm = ""
            boolCargo = True
            dblTransaccion = 0
        End Sub

        ''' <summary>
        ''' Returns Object holding the string. Sixteen values follow the sixteen columns, with
        ''' dblTicket in DD_FolioTicket and the flag last but one.
        ''' </summary>
        Public Function CreaInsert()
            Dim strfecha As String
            Dim str As String

            strfecha = dtFecha.Day.ToString.Trim() & "/" & dtFecha.Month.ToString.Trim() & "/" & dtFecha.Year.ToString.Trim() & " " & strHora
            str = ""

            str = "insert into R_DetDevoluciones (DD_Empresa, DD_Suc, DD_Folio, DD_Fecha, DD_FolioTicket, DD_ClaveProd, DD_Cantidad, DD_Precio, DD_PorcenIva, DD_Subtotal, DD_Descuento, DD_Iva, DD_Total, DD_ClaveProm, DD_Cargo, DD_Transaccion) values("
            str = str & intEmpresa.ToString & "," & intSucursal.ToString & "," & dblFolio.ToString & ",convert(datetime,'" & Texto(strfecha) & "',103), " & dblTicket & ", '" & Texto(strClaveProd) & "'," & dblCantidad.ToString & ", " & dblPrecio.ToString & "," & _
                        intPorcenIva.ToString & "," & dblSubTotal.ToString & "," & dblDescuento.ToString & "," & dblIva.ToString & "," & dblTotal.ToString & ",'" & Texto(strClaveProm) & "'," & If(boolCargo = True, "1", "0") & "," & dblTransaccion.ToString & ")"
            Return str
        End Function
    End Structure

    ''' <summary>
    ''' Cash movement record for R_Caja. It holds the movement code, sign, reference, amounts, user
    ''' and observations, timed from dtFecha plus strHora.
    ''' </summary>
    Public Structure MovimientoCaja
        Public intEmpresa As Integer
        Public intSuc As Integer
        Public dtFecha As Date
        Public strHora As String
        Public strClaveMov As String
        Public dblFolio As Double
        Public strSigno As String
        Public strReferencia As String
        Public dblSubTotal As Double
        Public dblIva As Double
        Public dblTotal As Double
        Public strUsuario As String
        Public strObservaciones As String
        Public dblTransaccion As Double

        Public Sub Inicializa()
            intEmpresa = 0
            intSuc = 0
            dtFecha = Date.Now
            strHora = Date.Now.TimeOfDay.ToString.Substring(0, 8)
            strClaveMov = ""
            dblFolio = 0
            ' Cash movements default to the "+" sign, unlike Movimiento, whose default is "-".
            strSigno = "+"
            strReferencia = ""
            dblSubTotal = 0
            dblIva = 0
            dblTotal = 0
            strUsuario = ""
            strObservaciones = ""
            dblTransaccion = 0
        End Sub

        ''' <summary>
        ''' strReferencia is written to C_Refcia. The date is built as in the return records and
        ''' converted with style 103.
        ''' </summary>
        Public Function CreaInsert()
            Dim strfecha As String
            Dim str As String

            strfecha = dtFecha.Day.ToString.Trim() & "/" & dtFecha.Month.ToString.Trim() & "/" & dtFecha.Year.ToString.Trim() & " " & strHora
            str = ""

            str = "insert into R_Caja (C_Empresa, C_Suc, C_Fecha, C_ClaveMov, C_Folio, C_Signo, C_Refcia, C_Subtotal, C_Iva, C_Total, C_Usuario, C_Observaciones, C_Transaccion) values (" & _
            intEmpresa.ToString & "," & intSuc.ToString & ",convert(datetime,'" & Texto(strfecha) & "',103),'" & Texto(strClaveMov) & "'," & dblFolio.ToString & ",'" & _
            Texto(strSigno) & "','" & Texto(strReferencia) & "'," & dblSubTotal.ToString & "," & dblIva.ToString & "," & dblTotal.ToString & ",'" & _
            Texto(strUsuario) & "','" & Texto(strObservaciones) & "'," & dblTransaccion.ToString & ")"
            Return str

        End Function
    End Structure

    ''' <summary>
    ''' Closing-control record for R_ControlCierre. It holds the closing amounts by kind (cards,
    ''' cash, vouchers, other), the deposit text and a second capture date.
    ''' </summary>
    Public Structure CtrlCierre
        Public intEmpresa As Integer
        Public intSuc As Integer
        Public dblFolio As Double
        Public dtFecha As Date
        Public strHora As String
        Public strUsuario As String
        Public StrTipoCorte As String 'CC_tipo 
        Public dblImporte As Double
        Public dblImporteR As Double 'CC_importeR 
        ''' <summary>
        ''' Capture date. CreaInsert pairs it with strHora, the same time string used for dtFecha.
        ''' </summary>
        Public dtFechaC As Date
        Public strFDeposito As String 'CC_FDeposito 
        Public strFDepositoOk As String
        Public dblImporteFD As Double 'CC_ImporteFD
        Public dblTarjetasC As Double
        Public dblEfectivoC As Double
        Public dblValesC As Double
        Public dblOtraTR As Double


        Public Sub Inicializa()
            intEmpresa = 0
            intSuc = 0
            dblFolio = 0
            dtFecha = Date.Now
            strHora = Date.Now.TimeOfDay.ToString.Substring(0, 8)
            strUsuario = ""
            ' Defaults to a single space, so cc_tipo receives ' ' rather than '' when the caller
            ' does not set it.
            StrTipoCorte = " "
            dblImporte = 0
            dblImporteR = 0
            dtFechaC = Date.Now
            strFDeposito = ""
            strFDepositoOk = ""
            dblImporteFD = 0
            dblTarjetasC = 0
            dblValesC = 0
            dblEfectivoC = 0
            dblOtraTR = 0
        End Sub

        ''' <summary>
        ''' Unlike the other builders, every number here is wrapped in single quotes, so it reaches
        ''' the server as a string literal. The mapping is dblTarjetasC to CC_TarjetaC, dblEfectivoC
        ''' to CC_EfectivoCap, dblValesC to CC_ValesCap and dblOtraTR to CC_OtraCap. There are
        ''' fourteen values for fourteen columns.
        ''' </summary>
        Public Function CreaInsert()
            Dim strfecha As String
            Dim strFechac As String
            Dim str As String

            strfecha = dtFecha.Day.ToString.Trim() & "/" & dtFecha.Month.ToString.Trim() & "/" & dtFecha.Year.ToString.Trim() & " " & strHora


            ' CC_FechaCap takes dtFechaC's day, month and year but strHora's time. Both converted
            ' dates therefore share one clock reading.
            strFechac = dtFechaC.Day.ToString.Trim() & "/" & dtFechaC.Month.ToString.Trim() & "/" & dtFechaC.Year.ToString.Trim() & " " & strHora
            str = ""

            str = "insert into R_ControlCierre (CC_Empresa, CC_Suc, cc_Fecha, CC_Importe, CC_usuario,cc_tipo, cc_importeR ,CC_FDeposito,CC_ImporteFD,CC_FechaCap,CC_TarjetaC,CC_EfectivoCap,CC_ValesCap,CC_OtraCap) "
            str &= "values("
            str = str & intEmpresa.ToString & "," & intSuc.ToString & ",convert(datetime,'" & Texto(strfecha) & "',103), '" & dblImporte.ToString & "','" & _
                Texto(strUsuario.ToString) & "','" & _
                Texto(StrTipoCorte) & "','" & _
                dblImporteR.ToString & "','" & _
                Texto(strFDeposito) & "','" & _
                dblImporteFD.ToString & "',convert(datetime,'" & _
                Texto(strFechac) & "',103), '" & _
                dblTarjetasC.ToString & "','" & _
                dblEfectivoC.ToString & "','" & _
                dblValesC.ToString & "','" & _
                dblOtraTR & "')"

            Return str
        End Function
    End Structure

    ''' <summary>
    ''' Quote line record for R_Cotizaciones. It holds card data, product and description, prices
    ''' with and without tax, discount, promotion and gift flags, and cost.
    ''' </summary>
    Public Structure Cotizacón
        Public intEmpresa As Integer
        Public intSuc As Integer
        Public dblFolio As Double
        Public dtFecha As Date
        Public strHora As String
        Public strRefcia As String
        Public strTarjeta As String
        Public strTipoTarjeta As String
        Public strNombreTarjeta As String
        Public strTarjetaHabiente As String
        Public strClaveProducto As String
        Public strDescri As String
        Public dblCantidad As Double
        Public dblPrecioConIva As Double
        Public dblTotal As Double
        Public dblDescuento As Double
        Public intPorcenIva As Integer
        Public dblIva As Double
        Public dblSubTotal As Double
        Public dblImporte As Double
        Public intPorcenDesc As Integer
        Public intSecuencia As Integer
        Public strPromocion As String
        Public strArea As String
        Public boolPromoManual As Boolean
        Public strDescuentoT As String
        Public dblPrecio As Double
        Public dblImporteTotal As Double
        Public boolObsequio As Boolean
        Public dblCostoF As Double

        Public Sub Inicializa()
            intEmpresa = 0
            intSuc = 0
            dblFolio = 0
            dtFecha = Date.Now
            strHora = Date.Now.TimeOfDay.ToString.Substring(0, 8)
            strRefcia = ""
            strTarjeta = ""
            strTipoTarjeta = ""
            strNombreTarjeta = ""
            strTarjetaHabiente = ""
            strClaveProducto = ""
            strDescri = ""
            dblCantidad = 0
            dblPrecioConIva = 0
            dblTotal = 0
            dblDescuento = 0
            intPorcenIva = 0
            dblIva = 0
            dblSubTotal = 0
            dblImporte = 0
            intPorcenDesc = 0
            intSecuencia = 0
            strPromocion = ""
            strArea = ""
            boolPromoManual = False
            strDescuentoT = ""
            dblPrecio = 0
            dblImporteTotal = 0
            boolObsequio = False
            dblCostoF = 0
        End Sub

        ''' <summary>
        ''' Returns Object holding the string. Unlike the other builders, day and month are
        ''' zero-padded to two digits. boolPromoManual and boolObsequio become 1 or 0, and
        ''' dblPrecioConIva fills C_PrecioCI.
        ''' </summary>
        Public Function GetInsert(ByVal conGuardar As SqlClient.SqlConnection)
            Dim str As String
            Dim strfecha As String

            ' PadLeft adds a leading zero to one-digit values. For example, day 5 and month 7 give
            ' "05/07/yyyy" followed by strHora.
            strfecha = dtFecha.Day.ToString.Trim().PadLeft(2, "0"c) & "/" & dtFecha.Month.ToString.Trim().PadLeft(2, "0"c) & "/" & dtFecha.Year.ToString.Trim() & " " & strHora

            str = "Insert into R_Cotizaciones " & _
                  "(C_Empresa, C_Suc, C_Folio, C_Fecha, C_Refcia, C_Tarjeta, C_TipoTar, C_NombreTar, C_TarjetaHabiente, " & _
                  "C_ClaveProd,C_Descri, C_Cantidad, C_PrecioCI, C_Total, C_Descuento, C_PorcenIva, C_Iva, C_SubTotal, " & _
                  "C_Importe, C_PorcenDesc, C_Secuencia, C_Promocion, C_Area, C_PromoManual, C_DescuentoT, C_Precio, C_ImporteTotal, C_Obsequio, C_CostoF) " & _
                  "values(" & intEmpresa.ToString & "," & intSuc.ToString & "," & dblFolio.ToString & ", " & _
                  "Convert(datetime,'" & Texto(strfecha) & "',103),'" & Texto(strRefcia) & "','" & Texto(strTarjeta) & "','" & Texto(strTipoTarjeta) & "','" & _
                  Texto(strNombreTarjeta) & "','" & Texto(strTarjetaHabiente) & "','" & Texto(strClaveProducto) & "','" & _
                  Texto(strDescri) & "'," & dblCantidad.ToString & "," & dblPrecioConIva.ToString & "," & dblTotal.ToString & "," & _
                  dblDescuento.ToString & "," & intPorcenIva.ToString & "," & dblIva.ToString & "," & dblSubTotal.ToString & "," & _
                  dblImporte.ToString & "," & intPorcenDesc.ToString & "," & intSecuencia.ToString & ",'" & _
                  Texto(strPromocion) & "','" & Texto(strArea) & "'," & If(boolPromoManual = True, "1", "0") & ",'" & Texto(strDescuentoT) & "', " & _
                  dblPrecio.ToString & ", " & dblImporteTotal.ToString & "," & If(boolObsequio, "1", "0") & "," & dblCostoF.ToString.Trim & ")"
            Return str
        End Function
    End Structure

#End Region

#Region "Estructuras para pedidos"

    ''' <summary>
    ''' Order header record for R_CabPedidos. dtFecha and dtFechaEnvio are declared String despite
    ''' their prefix and are inserted as quoted text with no CONVERT, so the caller's format reaches
    ''' the columns unchanged.
    ''' </summary>
    Public Structure PedidosCab
        Public intEmpresa As Integer
        Public intSuc As Integer
        Public strFolio As String
        Public strTipoPedido As String
        Public dtFecha As String
        Public dtFechaEnvio As String
        Public strEstatus As String
        Public dblSubTotal As Double
        Public dblIva As Double
        Public dblTotal As Double
        ''' <summary>
        ''' Written to CP_Transaccion unquoted.
        ''' </summary>
        Public dlbTransaccion As Double
        Public strUsuario As String
        Public strComentario As String
        Public strUsuarioDist As String
        Public strReferencia As String
        Public strDocumento As String
        Public strClaveProveedor As String

        ''' <summary>
        ''' Starts every field empty or zero, including strEstatus, which has no default status
        ''' here.
        ''' </summary>
        Public Sub inicializa()
            intEmpresa = 0
            intSuc = 0
            strFolio = ""
            strTipoPedido = ""
            dtFecha = ""
            dtFechaEnvio = ""
            strEstatus = ""
            dblSubTotal = 0
            dblIva = 0
            dblTotal = 0
            strUsuario = ""
            dlbTransaccion = 0
            strComentario = ""
            strUsuarioDist = ""
            strReferencia = ""
            strDocumento = ""
            strClaveProveedor = ""

        End Sub

        ''' <summary>
        ''' Returns Object holding the string. Seventeen values follow the seventeen columns. The
        ''' two date strings and strEstatus are quoted through Texto like any other text.
        ''' </summary>
        Public Function creaInsert()
            Dim str As String = ""
            str = "INSERT INTO R_CabPedidos (CP_Empresa,CP_Suc,CP_Folio,CP_TipoPedido,CP_Fecha"
            str &= ",CP_FechaEnvio,CP_Estatus,CP_SubTotal,CP_Iva,CP_Total,CP_usuario"
            str &= ",CP_Transaccion,CP_Comentario,CP_UsuarioDist,CP_Referencia,CP_Documento"
            str &= ",CP_ClaveProveedor) "
            str &= "VALUES (" & intEmpresa.ToString.Trim & "," & intSuc.ToString.Trim & ",'" & Texto(strFolio)
            str &= "','" & Texto(strTipoPedido) & "', '" & Texto(dtFecha) & "'"
            str &= ",'" & Texto(dtFechaEnvio) & "','" & Texto(strEstatus)
            str &= "'" & "," & dblSubTotal.ToString.Trim
            str &= "," & dblIva.ToString.Trim & "," & dblTotal.ToString.Trim & ",'" & Texto(strUsuario)
            str &= "'," & dlbTransaccion.ToString.Trim & ",'" & Texto(strComentario) & "','" & Texto(strUsuarioDist)
            str &= "','" & Texto(strReferencia) & "','" & Texto(strDocumento) & "','" & Texto(strClaveProveedor) & "')"

            Return str
        End Function

    End Structure

    ''' <summary>
    ''' Order line record for R_DetPedidos. It holds requested, CEDIS and received quantities,
    ''' packaging data, and the existencia, venta, promedio, sugerido and maximo figures stored with
    ''' each line.
    ''' </summary>
    Public Structure PedidosDet

        Public intEmpresa As Integer
        Public intSuc As Integer
        Public strFolio As String
        Public strClaveProd As String
        Public dtFecha As String
        Public dblCantidadSol As Double
        Public dblCantidadCEDIS As Double
        Public dblCantidadReci As Double
        Public dblPrecio As Double
        Public intIvaPorcen As Integer
        Public dblSubtotal As Double
        Public dblIva As Double
        Public dblTotal As Double
        Public strEmpaque As String
        Public strUnidad As String
        Public strConcepto As String
        Public dblEmbalaje As Double
        Public dblTransaccion As Double
        Public intProdAd As Integer
        Public dblCantidadCalculada As Double

        Public dblExistencia As Double
        Public dblVenta As Double
        Public dblPromedio As Double
        Public dblSugerido As Double
        Public dblMaximo As Double

        Public Sub Inicializa()
            intEmpresa = 0
            intSuc = 0
            strFolio = ""
            strClaveProd = ""
            dtFecha = ""
            dblCantidadSol = 0
            dblCantidadCEDIS = 0
            dblCantidadReci = 0
            dblPrecio = 0
            intIvaPorcen = 0
            dblSubtotal = 0
            dblIva = 0
            dblTotal = 0
            strEmpaque = ""
            strUnidad = ""
            strConcepto = ""
            dblEmbalaje = 0
            dblTransaccion = 0
            intProdAd = 0
            dblCantidadCalculada = 0
            dblExistencia = 0
            dblVenta = 0
            dblPromedio = 0
            dblSugerido = 0
            dblMaximo = 0
        End Sub


        ''' <summary>
        ''' Values follow the 25 listed columns. The date comes before the product code even though
        ''' the fields are declared the other way round. The date string is quoted as given, and
        ''' DP_Existencia through DP_Maximo use plain ToString without Trim.
        ''' </summary>
        Public Function creaInsert()
            Dim str As String = ""
            str = "INSERT INTO R_DetPedidos (DP_Empresa,DP_Suc,DP_Folio,DP_Fecha,DP_ClaveProd,DP_CantidadSol,DP_CantidadCEDIS"
            str &= ",DP_CantidadReci,DP_Precio,DP_IvaPorcen,DP_Subtotal,DP_Iva,DP_Total,DP_Empaque,DP_embalaje"
            str &= ",DP_Unidad,DP_Transaccion,DP_Concepto,DP_ProdAd,DP_CantidadCalculada,DP_Existencia"
            str &= ",DP_Venta,DP_Promedio,DP_Sugerido,DP_Maximo) "
            str &= "VALUES (" & intEmpresa.ToString.Trim & "," & intSuc.ToString.Trim & ",'" & Texto(strFolio)
            str &= "','" & Texto(dtFecha) & "','" & Texto(strClaveProd) & "'," & dblCantidadSol.ToString.Trim
            str &= "," & dblCantidadCEDIS.ToString.Trim & "," & dblCantidadReci.ToString.Trim & "," & dblPrecio.ToString.Trim
            str &= "," & intIvaPorcen.ToString.Trim & "," & dblSubtotal.ToString.Trim & "," & dblIva.ToString.Trim
            str &= "," & dblTotal.ToString.Trim & ",'" & Texto(strEmpaque) & "'," & dblEmbalaje.ToString.Trim
            str &= ",'" & Texto(strUnidad) & "'," & dblTransaccion.ToString.Trim & ",'" & Texto(strConcepto) & "'," & intProdAd.ToString.Trim
            str &= "," & dblCantidadCalculada.ToString.Trim & "," & dblExistencia.ToString()
            str &= "," & dblVenta.ToString() & "," & dblPromedio.ToString() & "," & dblSugerido.ToString()
            str &= "," & dblMaximo.ToString() & ")"

            Return str
        End Function

    End Structure

#End Region
End Class
