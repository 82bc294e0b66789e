-- Tables and stored procedures that src/ reads and writes. Loaded by db/start.sh.
CREATE TABLE tblclientes (IdCliente VARCHAR(50) PRIMARY KEY, IdSucursal VARCHAR(50), IdTipoCliente VARCHAR(50),
  IdGrupoCliente VARCHAR(50), Nombre VARCHAR(200), Direccion VARCHAR(200), Telefono VARCHAR(50), Contacto VARCHAR(200),
  Nit VARCHAR(50), Tipo INT, estado INT, latitud VARCHAR(50), longitud VARCHAR(50), IdZona INT, IdRuta INT, IdNegocio INT,
  IdTipoCiudad VARCHAR(50), NombreNit VARCHAR(200), IdFecha DATETIME, email VARCHAR(100));
CREATE TABLE tblclientediames (IdRegistro INT, IdCliente VARCHAR(50));
CREATE TABLE tbltablapreciocliente (IdCliente VARCHAR(50), IdTabla INT);
CREATE TABLE tblclientesfactura (nit VARCHAR(50), nombre VARCHAR(200));
CREATE TABLE tblclientefood (IdCliente INT PRIMARY KEY, nombre VARCHAR(200), correo VARCHAR(100), telefono1 VARCHAR(50),
  telefono2 VARCHAR(50), telefono3 VARCHAR(50), Direccion VARCHAR(200), Entre VARCHAR(200), Referencia VARCHAR(200),
  latitud VARCHAR(50), longitud VARCHAR(50));
CREATE TABLE tblgrupoclientes (IdGrupoCliente VARCHAR(50), descripcion VARCHAR(200));
CREATE TABLE tbltipotabla (idTabla INT, descripcion VARCHAR(200), estado INT);
CREATE TABLE tblvisitamovil (IdVisita INT AUTO_INCREMENT PRIMARY KEY, IdCodigo INT, Descripcion VARCHAR(200), IdGrupo VARCHAR(50),
  IdTipoCiudad VARCHAR(50), IdTipoNegocio INT, IdRuta INT, IdZona INT, IdDia INT, Estado INT);

CREATE TABLE tblvendedores (IdVendedor VARCHAR(50) PRIMARY KEY, IdSucursal VARCHAR(50), nombre VARCHAR(200), direccion VARCHAR(200),
  telefono VARCHAR(50), referencia VARCHAR(200), email VARCHAR(100), IdAlmacen VARCHAR(50), imei VARCHAR(50));
CREATE TABLE tblalmacenes (IdAlmacen VARCHAR(50) PRIMARY KEY, nombre VARCHAR(200));
CREATE TABLE tblalmacenvendedor (IdVendedor VARCHAR(50), IdAlmacen VARCHAR(50));
CREATE TABLE tblparametromobil (IdParametro INT AUTO_INCREMENT PRIMARY KEY, IdUsuario VARCHAR(50), IdVendedor VARCHAR(50),
  Imei VARCHAR(50), IdDosificacion BIGINT, estado INT);
CREATE TABLE tblcobradores (IdCobrador VARCHAR(50) PRIMARY KEY, IdSucursal VARCHAR(50), nombre VARCHAR(200), direccion VARCHAR(200),
  telefono VARCHAR(50), referencia VARCHAR(200), email VARCHAR(100));
CREATE TABLE tblasignacioncartera (IdRegistro INT AUTO_INCREMENT PRIMARY KEY, IdCobrador VARCHAR(50), IdSucursal VARCHAR(50),
  IdGestion INT, estado INT, imei VARCHAR(50));
CREATE TABLE tbldetasignacioncartera (IdRegistro INT, IdVendedor VARCHAR(50), estado INT);
CREATE TABLE tblusuarios (IdUsuario VARCHAR(50) PRIMARY KEY, IdSucursal VARCHAR(50), nombre VARCHAR(200), clave VARCHAR(100),
  nivel VARCHAR(50), estado INT);
CREATE TABLE tblusuarioimei (IdUsuarioImei INT AUTO_INCREMENT PRIMARY KEY, IdRegistro VARCHAR(50), IdUsuario VARCHAR(50),
  IdVendedor VARCHAR(50), imei VARCHAR(50), inicio DATETIME, fin DATETIME, estado INT);
CREATE TABLE tbluserpath (idUserPath INT AUTO_INCREMENT PRIMARY KEY, idUsuarioImei INT, latitud VARCHAR(50), longitud VARCHAR(50),
  fecha DATETIME);
CREATE TABLE tbltransportistas (IdTransportista VARCHAR(50) PRIMARY KEY, Nombre VARCHAR(200), Direccion VARCHAR(200),
  Telefono VARCHAR(50), Referencia VARCHAR(200), Estado INT);

CREATE TABLE tblcobrospendientes (idRegistro INT AUTO_INCREMENT PRIMARY KEY, idCobrador VARCHAR(50), imei VARCHAR(50),
  fecha DATETIME, apertura DATETIME, cierre DATETIME, descripcion VARCHAR(200), saldoInicial DOUBLE, saldoFinal DOUBLE,
  cobrado DOUBLE, recibido DOUBLE, estado INT);
CREATE TABLE tbldetcobrospendientes (idDetRegistro INT AUTO_INCREMENT PRIMARY KEY, idRegistro INT, IdCliente VARCHAR(50),
  fecha DATETIME, nroDoc INT, monto DOUBLE, idTipo VARCHAR(50), detalle VARCHAR(200), latitud VARCHAR(50), longitud VARCHAR(50),
  estado INT);
CREATE TABLE tblventaeditorial (IdVenta INT AUTO_INCREMENT PRIMARY KEY, fecha DATETIME, MontoVenta DOUBLE, MontoPagado DOUBLE,
  MontoSaldo DOUBLE, MontoDevuelto DOUBLE, IdVendedor VARCHAR(50), IdCliente VARCHAR(50), IdSucursal VARCHAR(50), estado INT,
  IdGestion INT);
CREATE TABLE tblcccobroctas (idcobro INT AUTO_INCREMENT PRIMARY KEY, IdCobrador VARCHAR(50), Fecha DATETIME,
  Descripcion VARCHAR(200), estado INT);
CREATE TABLE tblccctascobrar (idregistro INT AUTO_INCREMENT PRIMARY KEY, IdTipo VARCHAR(10), nrodoc INT, idcliente VARCHAR(50),
  estado INT);
CREATE TABLE tblccdetcobroctas (idcobro INT, idregistro INT, Monto DOUBLE);
CREATE TABLE tblpagoventa (IdPago INT AUTO_INCREMENT PRIMARY KEY, IdCodigo VARCHAR(50), IdVenta INT, NroDoc INT, Numero DOUBLE,
  fecha DATETIME, descripcion VARCHAR(200), monto DOUBLE, estado INT, IdUsuario VARCHAR(50), TipoPago VARCHAR(50));

CREATE TABLE tblpedidosmobil (IdPedido INT AUTO_INCREMENT PRIMARY KEY, IdTipoPago VARCHAR(50), FechaPedido DATETIME,
  FechaPago DATETIME, Total DOUBLE, Cliente VARCHAR(200), Direccion VARCHAR(200), Latitud VARCHAR(50), Longitud VARCHAR(50),
  Estado INT, IdUsuario VARCHAR(50), IdFecha DATETIME,
  IdAlmacen VARCHAR(50), IdCliente VARCHAR(50), IdVendedor VARCHAR(50), IdSucursal VARCHAR(50), Nit VARCHAR(50),
  Nombre VARCHAR(200), fecha DATETIME, NroDoc BIGINT, Monto DOUBLE, IdFactura BIGINT, IdDosificacion BIGINT, Tipo BIGINT,
  Anticipo DOUBLE, Descuento DECIMAL(12,2), Saldo DOUBLE, IdMotivo BIGINT, Descripcion VARCHAR(200), FecEnt DATETIME,
  IdTipoVenta VARCHAR(50), Costo DECIMAL(12,2), Volumen DECIMAL(12,2), Peso DECIMAL(12,2), Bulto DECIMAL(12,2),
  Entregado DATETIME, IdEnvio VARCHAR(50), IdEntrega VARCHAR(50), IdTipoNota VARCHAR(50), ControlCode VARCHAR(50));
CREATE TABLE tbldetpedidosmobil (Id INT AUTO_INCREMENT PRIMARY KEY, IdPedido INT, IdProducto VARCHAR(50), Cantidad DECIMAL(12,2),
  Precio DECIMAL(12,2), SubTotal DECIMAL(12,2), IdTipo INT INVISIBLE DEFAULT 1);
CREATE TABLE tbltipoprecios (IdProducto VARCHAR(50), IdTipo INT, Cantidad DECIMAL(12,2));
CREATE TABLE tblenviofood (IdEnvio INT AUTO_INCREMENT PRIMARY KEY, IdPedido INT, IdSucursal VARCHAR(50), IdCliente VARCHAR(50),
  IdVendedor VARCHAR(50), fecha DATETIME, pagar DECIMAL(12,2), pagado DECIMAL(12,2), devuelto DECIMAL(12,2), Estado INT);
CREATE TABLE tblproformas (IdProforma INT AUTO_INCREMENT PRIMARY KEY, IdEmpresa VARCHAR(50), IdCliente VARCHAR(50),
  IdVendedor VARCHAR(50), IdSucursal VARCHAR(50), NroDoc INT, Fecha DATETIME, Valido DATETIME, Descripcion VARCHAR(200),
  Descargo VARCHAR(200), Tc DECIMAL(12,4), Monto DECIMAL(12,2), Estado INT, IdFecha DATETIME, IdAlmacen VARCHAR(50),
  Anticipo DECIMAL(12,2), Saldo DECIMAL(12,2), IdUsuario VARCHAR(50));
CREATE TABLE tbldetproformas (IdDetProforma INT AUTO_INCREMENT PRIMARY KEY, IdProforma INT, IdProducto VARCHAR(50),
  Enviado DECIMAL(12,2), Recibido DECIMAL(12,2), Diferencia DECIMAL(12,2), Precio DECIMAL(12,2), Descuento DECIMAL(12,2),
  SubTotal DECIMAL(12,2));

CREATE TABLE tblpedidofood (IdPedido INT AUTO_INCREMENT PRIMARY KEY, IdTipo INT, IdCliente VARCHAR(50), IdVendedor VARCHAR(50),
  Nit VARCHAR(50), Nombre VARCHAR(200), Descripcion VARCHAR(200), Fecha DATETIME, Monto DECIMAL(12,2), Estado INT,
  IdUsuario VARCHAR(50), IdFecha DATETIME);
CREATE TABLE tbldetpedidofood (IdDetPedido INT AUTO_INCREMENT PRIMARY KEY, IdPedido INT, IdProducto VARCHAR(50),
  IdSucursal VARCHAR(50), Descripcion VARCHAR(200), Cantidad DECIMAL(12,2), Precio DECIMAL(12,2), SubTotal DECIMAL(12,2),
  Estado INT, Inicio DATETIME, Fin DATETIME, Entrega DATETIME, Comanda INT);
CREATE TABLE tblproductoslocal (IdProducto VARCHAR(50) PRIMARY KEY, IdSucursal VARCHAR(50), IdGrupo VARCHAR(50),
  IdComanda VARCHAR(50), descripcion VARCHAR(200), PrecioVenta DECIMAL(12,2), PrecioCosto DECIMAL(12,2), estado INT, foto BLOB);
CREATE TABLE tblcomandalocal (IdComanda VARCHAR(50) PRIMARY KEY, Impresora VARCHAR(100));
CREATE TABLE tblgrupolocal (IdGrupo VARCHAR(50), descripcion VARCHAR(200), estado INT);
CREATE TABLE tblfacturaslocal (IdFactura INT AUTO_INCREMENT PRIMARY KEY, IdEmpresa VARCHAR(50), IdDosificacion INT,
  IdSucursal VARCHAR(50), IdTurno INT, IdGestion INT, IdMes INT, Nit VARCHAR(50), Nombre VARCHAR(200), NroAutorizacion BIGINT,
  FechaEmision DATETIME, FechaLimite DATETIME, Descripcion VARCHAR(200), CodigoControl VARCHAR(50), TotalFactura DECIMAL(12,2),
  Vuelto DECIMAL(12,2), Pagado DECIMAL(12,2), TotalICE DECIMAL(12,2), ImporteExento DECIMAL(12,2), ImporteNeto DECIMAL(12,2),
  DebitoFiscal DECIMAL(12,2), Costo DECIMAL(12,2), Estado INT, IdUsuario VARCHAR(50), IdFecha DATETIME, migra INT, NroDoc INT,
  Bono DECIMAL(12,2), Descuento DECIMAL(12,2));
CREATE TABLE tbldetfacturaslocal (IdDetFactura INT AUTO_INCREMENT PRIMARY KEY, IdFactura INT, IdEmpresa VARCHAR(50),
  IdDosificacion INT, IdSucursal VARCHAR(50), IdProducto VARCHAR(50), Precio DECIMAL(12,2), Cantidad DECIMAL(12,2),
  SubTotal DECIMAL(12,2));

CREATE TABLE tblproductos (IdProducto VARCHAR(50) PRIMARY KEY, IdGrupo VARCHAR(50), IdMedida VARCHAR(50), IdSubGrupo VARCHAR(50),
  descripcion VARCHAR(200), descripcion2 VARCHAR(200), preciocosto DECIMAL(12,2), precioventa DECIMAL(12,2), estado INT, foto BLOB);
CREATE TABLE tblfotoproducto (id BIGINT AUTO_INCREMENT PRIMARY KEY, IdProducto VARCHAR(50), Foto BLOB, Descripcion VARCHAR(200),
  Estado INT);
CREATE TABLE tblinventarioeditorial (IdAlmacen VARCHAR(50), IdProducto VARCHAR(50), disponibilidad DECIMAL(12,2),
  precioventa DECIMAL(12,2), precioCosto DECIMAL(12,2), PRIMARY KEY (IdAlmacen, IdProducto));
CREATE TABLE tblinventariomobil (IdRegistro INT AUTO_INCREMENT PRIMARY KEY, IdAlmacen VARCHAR(50), Fecha DATETIME, NroDoc INT,
  Tipo INT, Descripcion VARCHAR(200), Estado INT, IdUsuario VARCHAR(50), IdFecha DATETIME);
CREATE TABLE tbldetinventariomobil (IdDetRegistro INT AUTO_INCREMENT PRIMARY KEY, IdRegistro INT, Pos1 VARCHAR(50),
  Pos2 VARCHAR(50), Pos3 VARCHAR(50), Pos4 VARCHAR(50), Pos5 VARCHAR(50), IdProducto VARCHAR(50), Descripcion VARCHAR(200),
  Costo DECIMAL(12,2), Cantidad DECIMAL(12,2), Precio DECIMAL(12,2), SubTotal DECIMAL(12,2), Estado INT, Tipo INT);
CREATE TABLE tbltraspasoeditorial (IdTraspaso INT AUTO_INCREMENT PRIMARY KEY, IdAlmacenOri VARCHAR(50), IdAlmacenDes VARCHAR(50),
  Descripcion VARCHAR(200), IdUsuario VARCHAR(50), IdEmpresa VARCHAR(50), fecha DATETIME, Estado INT);
CREATE TABLE tbldettraspasoeditorial (IdDetTraspaso INT AUTO_INCREMENT PRIMARY KEY, IdTraspaso INT, IdAlmacenOri VARCHAR(50),
  IdProducto VARCHAR(50), Cantidad DOUBLE, IdAlmacenDes VARCHAR(50), IdEmpresa VARCHAR(50), Valor DECIMAL(12,2),
  Usuario VARCHAR(50), Recibido DOUBLE);
CREATE TABLE tblcompras (IdCompra INT AUTO_INCREMENT PRIMARY KEY, IdEmpresa VARCHAR(50), IdCliente VARCHAR(50),
  IdSucursal VARCHAR(50), Descripcion VARCHAR(200), Tc DECIMAL(12,4), Monto DECIMAL(12,2), IdUsuario VARCHAR(50),
  IdTipoCompra INT, IdGestion INT, IdAlmacen VARCHAR(50), MontoPagado DECIMAL(12,2), Estado INT, Fecha DATETIME, NroDoc INT,
  Doc VARCHAR(50), IdCuenta VARCHAR(50));
CREATE TABLE tbldetcompras (IdDetCompra INT AUTO_INCREMENT PRIMARY KEY, IdCompra INT, IdProducto VARCHAR(50),
  Costo DECIMAL(12,2), Cantidad DECIMAL(12,2), Venta DECIMAL(12,2), Descripcion VARCHAR(200));
CREATE TABLE tbldosificaciones (IdDosificacion BIGINT AUTO_INCREMENT PRIMARY KEY, IdEmpresa VARCHAR(50), IdSucursal VARCHAR(50),
  Descripcion VARCHAR(200), NroAutorizacion BIGINT, NroInicial BIGINT, NroActual BIGINT, FechaInicio DATETIME,
  FechaLimite DATETIME, Llave VARCHAR(200), Encabezado1 VARCHAR(200), Encabezado2 VARCHAR(200), Pie1 VARCHAR(200),
  Pie2 VARCHAR(200), Estado BIGINT);

CREATE TABLE tblempresas (IdEmpresa VARCHAR(50) PRIMARY KEY, Nombre VARCHAR(200), NIT VARCHAR(50), Direccion VARCHAR(200),
  Telefono VARCHAR(50), www VARCHAR(100), email VARCHAR(100), Logo VARCHAR(200), Foto BLOB);
CREATE TABLE tblestados (IdEstado BIGINT, Estado VARCHAR(100));
CREATE TABLE tblmsgrupos (IdRegistro INT, IdGrupo VARCHAR(50), Descripcion VARCHAR(200), Estado INT);
CREATE TABLE tblpantallamovil (IdPantalla INT, DESCRIPCION VARCHAR(200));
CREATE TABLE tblopcionespantallamovil (IdOpcionesPantallaMovil INT, IdPantalla INT, DESCRIPCION VARCHAR(200), Estado INT);
CREATE TABLE tblparametrosgeneralesmovil (IdParametroGeneral INT, Tipo VARCHAR(50), Descripcion VARCHAR(200), Par1 VARCHAR(100),
  Par2 VARCHAR(100), Par3 VARCHAR(100), Par4 VARCHAR(100), Par5 VARCHAR(100), Estado INT);
CREATE TABLE tbltiponota (IdTipo VARCHAR(50), Descripcion VARCHAR(200));
CREATE TABLE tblwebmodulos (IdWebModulos INT, Nombre VARCHAR(200));
CREATE TABLE tblwebopcion (IdWebOpcion INT, IdWebModulo INT, nombre VARCHAR(200), url VARCHAR(200), estado INT);
CREATE TABLE tbllogproceso (IdLog INT AUTO_INCREMENT PRIMARY KEY, IdRegistro INT, IdEmpresa VARCHAR(50), Descripcion VARCHAR(200),
  IdUsuario VARCHAR(50), IpHost VARCHAR(50), IdFecha DATETIME);

DELIMITER //
CREATE PROCEDURE ACTUALIZAR_CLIENTES_MOVIL(_IDCLIENTE VARCHAR(50), _NOMBRE VARCHAR(200), _DIRECCION VARCHAR(200),
  _TELEFONO VARCHAR(50), _CONTACTO VARCHAR(200), _NIT VARCHAR(50), _NOMBRENIT VARCHAR(200), _LATITUD VARCHAR(50),
  _LONGITUD VARCHAR(50), _IDZONA INT, _IDRUTA INT, _IDNEGOCIO INT, _IDTIPOCIUDAD VARCHAR(50))
  UPDATE tblclientes SET Nombre = _NOMBRE, Direccion = _DIRECCION, Telefono = _TELEFONO, Contacto = _CONTACTO, Nit = _NIT,
    NombreNit = _NOMBRENIT, latitud = _LATITUD, longitud = _LONGITUD, IdZona = _IDZONA, IdRuta = _IDRUTA,
    IdNegocio = _IDNEGOCIO, IdTipoCiudad = _IDTIPOCIUDAD WHERE IdCliente = _IDCLIENTE //

CREATE PROCEDURE INSERTAR_COMPRAEDITORIAL(INOUT _IDCOMPRA INT, _IDEMPRESA VARCHAR(50), _IDCLIENTE VARCHAR(50),
  _IDSUCURSAL VARCHAR(50), _DESCRIPCION VARCHAR(200), _TC DECIMAL(12,4), _MONTO DECIMAL(12,2), _IDUSUARIO VARCHAR(50),
  _IDTIPOCOMPRA INT, _IDGESTION INT, _IDALMACEN VARCHAR(50), _MONTOPAGADO DECIMAL(12,2), _ESTADO INT, _FECHA DATETIME,
  _NRODOC INT, _DOC VARCHAR(50), _IDCUENTA VARCHAR(50))
BEGIN
  INSERT INTO tblcompras (IdEmpresa, IdCliente, IdSucursal, Descripcion, Tc, Monto, IdUsuario, IdTipoCompra, IdGestion,
    IdAlmacen, MontoPagado, Estado, Fecha, NroDoc, Doc, IdCuenta) VALUES (_IDEMPRESA, _IDCLIENTE, _IDSUCURSAL, _DESCRIPCION,
    _TC, _MONTO, _IDUSUARIO, _IDTIPOCOMPRA, _IDGESTION, _IDALMACEN, _MONTOPAGADO, _ESTADO, _FECHA, _NRODOC, _DOC, _IDCUENTA);
  SET _IDCOMPRA = LAST_INSERT_ID();
END //

CREATE PROCEDURE INSERTAR_DETCOMPRAFOOD(_IDCOMPRA INT, _IDPRODUCTO VARCHAR(50), _COSTO DECIMAL(12,2), _CANTIDAD DECIMAL(12,2),
  _VENTA DECIMAL(12,2), _DESCRIPCION VARCHAR(200))
  INSERT INTO tbldetcompras (IdCompra, IdProducto, Costo, Cantidad, Venta, Descripcion)
    VALUES (_IDCOMPRA, _IDPRODUCTO, _COSTO, _CANTIDAD, _VENTA, _DESCRIPCION) //

CREATE PROCEDURE INSERTAR_PAGOPENDIENTEMOVIL(INOUT _IDPAGO INT, _IDCODIGO VARCHAR(50), _MONTO DOUBLE, _IDUSUARIO VARCHAR(50),
  _IDCOMPRA INT, _DESCRIPCION VARCHAR(200), _FECHA DATETIME, _NRODOC INT, _NUMERO DOUBLE, _TIPOPAGO VARCHAR(50))
BEGIN
  INSERT INTO tblpagoventa (IdCodigo, IdVenta, NroDoc, Numero, fecha, descripcion, monto, estado, IdUsuario, TipoPago)
    VALUES (_IDCODIGO, _IDCOMPRA, _NRODOC, _NUMERO, _FECHA, _DESCRIPCION, _MONTO, 1, _IDUSUARIO, _TIPOPAGO);
  SET _IDPAGO = LAST_INSERT_ID();
END //

CREATE PROCEDURE INSERTAR_PEDIDOFOOD(INOUT _IDPEDIDO INT, _NIT VARCHAR(50), _NOMBRE VARCHAR(200), _DESCRIPCION VARCHAR(200),
  _IDUSUARIO VARCHAR(50), _IDTIPO INT, _IDCLIENTE VARCHAR(50), _IDVENDEDOR VARCHAR(50))
BEGIN
  INSERT INTO tblpedidofood (IdTipo, IdCliente, IdVendedor, Nit, Nombre, Descripcion, Fecha, Monto, Estado, IdUsuario, IdFecha)
    VALUES (_IDTIPO, _IDCLIENTE, _IDVENDEDOR, _NIT, _NOMBRE, _DESCRIPCION, NOW(), 0, 1, _IDUSUARIO, NOW());
  SET _IDPEDIDO = LAST_INSERT_ID();
END //

CREATE PROCEDURE INSERTAR_DETPEDIDOFOOD(_IDPEDIDO INT, _IDPRODUCTO VARCHAR(50), _CANTIDAD DECIMAL(12,2), _PRECIO DECIMAL(12,2),
  _IDSUCURSAL VARCHAR(50), _DESCRIPCION VARCHAR(200), _ESTADO INT)
  INSERT INTO tbldetpedidofood (IdPedido, IdProducto, IdSucursal, Descripcion, Cantidad, Precio, SubTotal, Estado)
    VALUES (_IDPEDIDO, _IDPRODUCTO, _IDSUCURSAL, _DESCRIPCION, _CANTIDAD, _PRECIO, _CANTIDAD * _PRECIO, _ESTADO) //

CREATE PROCEDURE INSERTAR_PEDIDOMOBIL(INOUT _IDPEDIDO INT, _NIT VARCHAR(50), _NOMBRE VARCHAR(200), _IDUSUARIO VARCHAR(50),
  _IDCLIENTE VARCHAR(50), _IDVENDEDOR VARCHAR(50), _FECHA DATETIME, _IDENVIO VARCHAR(50), _DESCRIPCION VARCHAR(200),
  _IDALMACEN VARCHAR(50), _FECENT DATETIME, _IDTIPOVENTA VARCHAR(50), _DESCUENTO DECIMAL(12,2), _ANTICIPO DOUBLE,
  _NRODOC BIGINT, _LATITUD VARCHAR(50), _LONGITUD VARCHAR(50), _ESTADO INT, _IDFACTURA BIGINT, _IDDOSIFICACION BIGINT,
  _IDMOTIVO BIGINT, _TIPO BIGINT, _TIPONOTA VARCHAR(50))
BEGIN
  INSERT INTO tblpedidosmobil (Nit, Nombre, IdUsuario, IdCliente, IdVendedor, fecha, IdEnvio, Descripcion, IdAlmacen, FecEnt,
    IdTipoVenta, Descuento, Anticipo, NroDoc, Latitud, Longitud, Estado, IdFactura, IdDosificacion, IdMotivo, Tipo, IdTipoNota,
    IdFecha) VALUES (_NIT, _NOMBRE, _IDUSUARIO, _IDCLIENTE, _IDVENDEDOR, _FECHA, _IDENVIO, _DESCRIPCION, _IDALMACEN, _FECENT,
    _IDTIPOVENTA, _DESCUENTO, _ANTICIPO, _NRODOC, _LATITUD, _LONGITUD, _ESTADO, _IDFACTURA, _IDDOSIFICACION, _IDMOTIVO, _TIPO,
    _TIPONOTA, NOW());
  SET _IDPEDIDO = LAST_INSERT_ID();
END //

CREATE PROCEDURE INSERTAR_FACPUNTOPEDIDOMOBILDESDE(_IDPEDIDO INT, _IDUSUARIO VARCHAR(50), _CODIGOCONTROL VARCHAR(50),
  _IDVENDEDOR VARCHAR(50), _IMEI VARCHAR(50), _IDFACTURA BIGINT)
  UPDATE tblpedidosmobil SET IdFactura = _IDFACTURA, ControlCode = _CODIGOCONTROL,
    IdDosificacion = (SELECT MAX(IdDosificacion) FROM tblparametromobil WHERE Imei = _IMEI AND estado = 1)
    WHERE IdPedido = _IDPEDIDO //

CREATE PROCEDURE INSERTAR_TRASPASOEDITORIAL(INOUT _IDTRASPASO INT, _IDALMACENO VARCHAR(50), _IDALMACEND VARCHAR(50),
  _DESCRIPCION VARCHAR(200), _IDUSUARIO VARCHAR(50), _IDEMPRESA VARCHAR(50))
BEGIN
  INSERT INTO tbltraspasoeditorial (IdAlmacenOri, IdAlmacenDes, Descripcion, IdUsuario, IdEmpresa, fecha, Estado)
    VALUES (_IDALMACENO, _IDALMACEND, _DESCRIPCION, _IDUSUARIO, _IDEMPRESA, NOW(), 1);
  SET _IDTRASPASO = LAST_INSERT_ID();
END //

CREATE PROCEDURE INSERTAR_DETTRASPASOEDITORIAL(_IDTRASPASO INT, _IDALMACENO VARCHAR(50), _IDPRODUCTO VARCHAR(50),
  _CANTIDAD DOUBLE, _IDALMACEND VARCHAR(50), _IDEMPRESA VARCHAR(50), _VALOR DECIMAL(12,2), _USUARIO VARCHAR(50))
  INSERT INTO tbldettraspasoeditorial (IdTraspaso, IdAlmacenOri, IdProducto, Cantidad, IdAlmacenDes, IdEmpresa, Valor, Usuario,
    Recibido) VALUES (_IDTRASPASO, _IDALMACENO, _IDPRODUCTO, _CANTIDAD, _IDALMACEND, _IDEMPRESA, _VALOR, _USUARIO, 0) //

CREATE PROCEDURE CONSOLIDARTRASPASOEDITORIAL(_IDTRASPASO INT, _IDUSUARIO VARCHAR(50))
BEGIN
  UPDATE tblinventarioeditorial ie JOIN (SELECT IdAlmacenOri, IdProducto, SUM(Cantidad) AS c FROM tbldettraspasoeditorial
    WHERE IdTraspaso = _IDTRASPASO GROUP BY IdAlmacenOri, IdProducto) d ON ie.IdAlmacen = d.IdAlmacenOri
    AND ie.IdProducto = d.IdProducto SET ie.disponibilidad = ie.disponibilidad - d.c;
  INSERT INTO tblinventarioeditorial (IdAlmacen, IdProducto, disponibilidad) SELECT IdAlmacenDes, IdProducto, SUM(Cantidad)
    FROM tbldettraspasoeditorial WHERE IdTraspaso = _IDTRASPASO GROUP BY IdAlmacenDes, IdProducto
    ON DUPLICATE KEY UPDATE disponibilidad = disponibilidad + VALUES(disponibilidad);
  UPDATE tbldettraspasoeditorial SET Recibido = Cantidad WHERE IdTraspaso = _IDTRASPASO;
  UPDATE tbltraspasoeditorial SET Estado = 2 WHERE IdTraspaso = _IDTRASPASO;
END //

CREATE PROCEDURE ACTUALIZAR_DOSIFICACIONMOVIL(_IDDOSIFICACION BIGINT, _NROACTUAL BIGINT)
  UPDATE tbldosificaciones SET NroActual = _NROACTUAL WHERE IdDosificacion = _IDDOSIFICACION //
DELIMITER ;
