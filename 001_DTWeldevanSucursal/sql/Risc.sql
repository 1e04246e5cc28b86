-- The branch database (Risc): one table for each table that the code names, with the columns it names.

CREATE TABLE r_tienda (
    T_Empresa int,
    T_Suc int
);

CREATE TABLE R_Actualizaciones (
    A_Empresa int,
    A_Suc int,
    A_Archivo nvarchar(100),
    A_Fecha datetime
);

CREATE TABLE R_ActualizaSistemas (
    A_Empresa int,
    A_Suc int,
    A_Archivo nvarchar(100),
    A_Fecha datetime
);

CREATE TABLE r_folioventa (
    fv_folio float,
    fv_transaccion float,
    fv_tipotrans nvarchar(1)
);

CREATE TABLE R_CabVenta (
    CV_Empresa int,
    CV_Suc int,
    CV_Folio float,
    CV_Fecha datetime,
    CV_Cliente nvarchar(20),
    CV_Subtotal float,
    CV_Descuento float,
    CV_Iva float,
    CV_Total float,
    CV_Cajero nvarchar(20),
    CV_Usuario nvarchar(20),
    CV_PC nvarchar(50),
    CV_Factura nvarchar(20),
    CV_ImpPagado float,
    CV_Estatus nvarchar(1),
    CV_ClaveVend nvarchar(20),
    CV_Transaccion float,
    CV_TipoRef nvarchar(10),
    CV_Referencia nvarchar(50),
    CV_CFDI_Enviado nvarchar(1),
    CV_CFDI_FEC datetime,
    CV_TipoVend nvarchar(10),
    CV_Origen nvarchar(10),
    CV_PrimeraCompra int
);

CREATE TABLE R_DetVenta (
    DV_Empresa int,
    DV_Suc int,
    DV_Folio float,
    DV_Fecha datetime,
    DV_Cliente nvarchar(20),
    DV_ClaveProd nvarchar(20),
    DV_Cantidad float,
    DV_Precio float,
    DV_PorcenIva int,
    DV_Subtotal float,
    DV_Descuento float,
    DV_Iva float,
    DV_Total float,
    DV_ClaveProm nvarchar(20),
    DV_Cargo bit,
    DV_CanDev float,
    DV_Secuencia int,
    DV_Area nvarchar(20),
    DV_Peso float,
    DV_Transaccion float,
    DV_Salidas nvarchar(1),
    DV_PorcenDesc float,
    DV_Costo float,
    DV_Origen nvarchar(10),
    DV_Especial int,
    DV_EstadoPuntos int
);

CREATE TABLE R_Pagos (
    P_Empresa int,
    P_Suc int,
    P_Folio float,
    P_Fecha datetime,
    P_Ticket float,
    P_FormaPag nvarchar(10),
    P_Banco nvarchar(20),
    P_Docto nvarchar(50),
    P_Importe float,
    P_Transaccion float,
    P_Pagado float,
    P_Cambio float,
    P_Origen nvarchar(10),
    P_EstadoPuntos int,
    P_TarjetaCL nvarchar(30)
);

CREATE TABLE R_Movimientos (
    M_Empresa int,
    M_Suc int,
    M_Folio float,
    M_ClaveMov nvarchar(10),
    M_Documento nvarchar(20),
    M_Referencia nvarchar(50),
    M_FechaDoc datetime,
    M_TipoDest nvarchar(10),
    M_ClaveCte nvarchar(20),
    M_ClaveProvee nvarchar(20),
    M_ClaveProd nvarchar(20),
    M_Signo nvarchar(1),
    M_Cantidad float,
    M_Precio float,
    M_Porceniva int,
    M_Subtotal float,
    M_Descuento float,
    M_Iva float,
    M_Total float,
    M_SucRef int,
    M_Usuario nvarchar(20),
    M_PC nvarchar(50),
    M_Traspaso bit,
    M_Compra bit,
    M_Venta bit,
    M_Transaccion float,
    M_Fecha datetime,
    M_VentaEspecial int
);

CREATE TABLE R_Inventario (
    I_Empresa int,
    I_Suc int,
    I_ClaveProd nvarchar(20),
    I_FechaUltMov datetime,
    I_FechaUltVenta datetime,
    I_FechaUltCom datetime,
    I_FechaUltCorte datetime,
    I_ExisIniMes float,
    I_ExisIniCorte float,
    I_Existencia float,
    I_Costos float
);

CREATE TABLE R_CabDevoluciones (
    CD_Empresa int,
    CD_Suc int,
    CD_Folio float,
    CD_Fecha datetime,
    CD_FolioTicket float,
    CD_Cliente nvarchar(20),
    CD_SubTotal float,
    CD_Descuento float,
    CD_Iva float,
    CD_Total float,
    CD_Usuario nvarchar(20),
    CD_PC nvarchar(50),
    CD_UserVenta nvarchar(20),
    CD_ClaveConcep nvarchar(10),
    CD_Observaciones nvarchar(200),
    CD_Transaccion float
);

CREATE TABLE R_DetDevoluciones (
    DD_Empresa int,
    DD_Suc int,
    DD_Folio float,
    DD_Fecha datetime,
    DD_FolioTicket float,
    DD_ClaveProd nvarchar(20),
    DD_Cantidad float,
    DD_Precio float,
    DD_PorcenIva int,
    DD_Subtotal float,
    DD_Descuento float,
    DD_Iva float,
    DD_Total float,
    DD_ClaveProm nvarchar(20),
    DD_Cargo bit,
    DD_Transaccion float
);

CREATE TABLE R_Caja (
    C_Empresa int,
    C_Suc int,
    C_Fecha datetime,
    C_ClaveMov nvarchar(10),
    C_Folio float,
    C_Signo nvarchar(1),
    C_Refcia nvarchar(50),
    C_Subtotal float,
    C_Iva float,
    C_Total float,
    C_Usuario nvarchar(20),
    C_Observaciones nvarchar(200),
    C_Transaccion float
);

CREATE TABLE R_ControlCierre (
    CC_Empresa int,
    CC_Suc int,
    CC_Fecha datetime,
    CC_Importe float,
    CC_Usuario nvarchar(20),
    CC_Tipo nvarchar(1),
    CC_ImporteR float,
    CC_FDeposito nvarchar(20),
    CC_ImporteFD float,
    CC_FechaCap datetime,
    CC_TarjetaC float,
    CC_EfectivoCap float,
    CC_ValesCap float,
    CC_OtraCap float
);

CREATE TABLE R_Cotizaciones (
    C_Empresa int,
    C_Suc int,
    C_Folio float,
    C_Fecha datetime,
    C_Refcia nvarchar(50),
    C_Tarjeta nvarchar(30),
    C_TipoTar nvarchar(10),
    C_NombreTar nvarchar(50),
    C_TarjetaHabiente nvarchar(100),
    C_ClaveProd nvarchar(20),
    C_Descri nvarchar(100),
    C_Cantidad float,
    C_PrecioCI float,
    C_Total float,
    C_Descuento float,
    C_PorcenIva int,
    C_Iva float,
    C_SubTotal float,
    C_Importe float,
    C_PorcenDesc int,
    C_Secuencia int,
    C_Promocion nvarchar(20),
    C_Area nvarchar(20),
    C_PromoManual bit,
    C_DescuentoT nvarchar(10),
    C_Precio float,
    C_ImporteTotal float,
    C_Obsequio bit,
    C_CostoF float
);

CREATE TABLE R_CabPedidos (
    CP_Empresa int,
    CP_Suc int,
    CP_Folio nvarchar(20),
    CP_TipoPedido nvarchar(10),
    CP_Fecha datetime,
    CP_FechaEnvio datetime,
    CP_Estatus nvarchar(10),
    CP_SubTotal float,
    CP_Iva float,
    CP_Total float,
    CP_Usuario nvarchar(20),
    CP_Transaccion float,
    CP_Comentario nvarchar(200),
    CP_UsuarioDist nvarchar(20),
    CP_Referencia nvarchar(50),
    CP_Documento nvarchar(50),
    CP_ClaveProveedor nvarchar(20)
);

CREATE TABLE R_DetPedidos (
    DP_Empresa int,
    DP_Suc int,
    DP_Folio nvarchar(20),
    DP_Fecha datetime,
    DP_ClaveProd nvarchar(20),
    DP_CantidadSol float,
    DP_CantidadCEDIS float,
    DP_CantidadReci float,
    DP_Precio float,
    DP_IvaPorcen int,
    DP_Subtotal float,
    DP_Iva float,
    DP_Total float,
    DP_Empaque nvarchar(20),
    DP_Embalaje float,
    DP_Unidad nvarchar(10),
    DP_Transaccion float,
    DP_Concepto nvarchar(50),
    DP_ProdAd int,
    DP_CantidadCalculada float,
    DP_Existencia float,
    DP_Venta float,
    DP_Promedio float,
    DP_Sugerido float,
    DP_Maximo float
);
