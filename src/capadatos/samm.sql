-- The MariaDB form of the program's SQL Server database, in its plainest working form: the
-- tables and columns that the reportes library reads, the views that add the joined columns,
-- the lookup rows that enu_tipoCatalogo and enu_subtipoCatalogo name, and _nombreArchivoExportar.
-- The server runs with sql_mode=MSSQL (stubs/mariadb.sh). Loading it again starts it anew.
CREATE OR REPLACE TABLE rep_reporte (id INT PRIMARY KEY, reporte VARCHAR(200) NOT NULL DEFAULT '',
  reporte_codigo VARCHAR(100) NOT NULL DEFAULT '', esFormato BOOLEAN NOT NULL DEFAULT 0);
CREATE OR REPLACE TABLE rep_campoReporte (id INT PRIMARY KEY, id_reporte INT NOT NULL,
  campoReporte VARCHAR(100) NOT NULL, tabla VARCHAR(100) NOT NULL DEFAULT '',
  parametroTotal BOOLEAN NOT NULL DEFAULT 0);
CREATE OR REPLACE TABLE rep_opcionReporte (id INT PRIMARY KEY, id_reporte INT NOT NULL,
  opcionReporte VARCHAR(100) NOT NULL, opcionReporte_codigo VARCHAR(100) NOT NULL,
  defecto BOOLEAN NOT NULL DEFAULT 0);
-- origenDato is the stored procedure that gives the data; origenDato_codigo, when set, the
-- reshaping that RFI.f_dtt_obtenerDataSource applies; duracion, its timeout in seconds.
CREATE OR REPLACE TABLE rep_origenDato (id INT PRIMARY KEY, id_reporte INT NOT NULL,
  origenDato VARCHAR(100) NOT NULL, origenDato_codigo VARCHAR(100) NULL, duracion INT NOT NULL DEFAULT 30);
-- indicador_codigo is "<template type>_<unit>", for example "2_kg".
CREATE OR REPLACE TABLE rep_indicador (id INT PRIMARY KEY, id_reporte INT NOT NULL,
  indicador_codigo VARCHAR(50) NULL, descripcion TEXT, cabecera TEXT, seccion1 TEXT, seccion2 TEXT,
  seccion3 TEXT, seccion4 TEXT, seccion5 TEXT, seccion6 TEXT, seccion7 TEXT, seccion8 TEXT);
CREATE OR REPLACE VIEW v_rep_indicador AS
  SELECT i.*, r.reporte AS rep_reporte_reporte FROM rep_indicador i JOIN rep_reporte r ON r.id = i.id_reporte;

CREATE OR REPLACE TABLE cat_tipoCatalogo (id INT PRIMARY KEY, tipoCatalogo VARCHAR(100) NOT NULL);
INSERT INTO cat_tipoCatalogo VALUES (1, 'TEMPARIO'), (2, 'EQUIPO'), (3, 'DETALLE_TEMPARIO');
CREATE OR REPLACE TABLE cat_subtipoCatalogo (id INT PRIMARY KEY, id_tipoCatalogo INT NOT NULL,
  subtipoCatalogo VARCHAR(100) NOT NULL DEFAULT '');
INSERT INTO cat_subtipoCatalogo VALUES (1, 1, 'KITS'), (2, 1, 'EQUIPOS ADICIONAL');
CREATE OR REPLACE TABLE cat_catalogo (id INT PRIMARY KEY, id_subtipoCatalogo INT NOT NULL,
  catalogo VARCHAR(200) NOT NULL DEFAULT '', codigoInventario VARCHAR(100) NOT NULL DEFAULT '');
-- A tempario (a catalog of type TEMPARIO) and the catalogs it is made of.
CREATE OR REPLACE TABLE cat_detalleTempario (id INT PRIMARY KEY, [id_catalogo.tempario] INT NOT NULL,
  id_catalogo INT NOT NULL, cantidadEstandar INT NOT NULL DEFAULT 0);
CREATE OR REPLACE VIEW v_cat_detalleTempario AS
  SELECT d.*, t.id_subtipoCatalogo AS cat_catalogo_tempario_id_subtipocatalogo,
    c.id_subtipoCatalogo AS cat_catalogo_id_subtipoCatalogo
  FROM cat_detalleTempario d JOIN cat_catalogo t ON t.id = d.[id_catalogo.tempario]
    JOIN cat_catalogo c ON c.id = d.id_catalogo;

CREATE OR REPLACE TABLE doc_documento (id INT PRIMARY KEY, prefijo VARCHAR(20) NOT NULL DEFAULT '',
  numero INT NOT NULL DEFAULT 0);
CREATE OR REPLACE TABLE doc_itemDocumento (id INT PRIMARY KEY, id_documento INT NOT NULL,
  cantidadPlaneado DOUBLE NOT NULL DEFAULT 0);
-- The tempario that an item of a document was taken from.
CREATE OR REPLACE TABLE doc_documento_catalogo_tempario (id INT PRIMARY KEY, id_documento INT NOT NULL,
  id_itemDocumento INT NOT NULL, [id_catalogo.tempario] INT NOT NULL);
CREATE OR REPLACE VIEW v_doc_documento_catalogo_tempario AS
  SELECT d.*, t.id_subtipoCatalogo AS cat_catalogo_tempario_id_subtipocatalogo
  FROM doc_documento_catalogo_tempario d JOIN cat_catalogo t ON t.id = d.[id_catalogo.tempario];
CREATE OR REPLACE TABLE doc_condicion (id INT PRIMARY KEY, condicion VARCHAR(500) NOT NULL);
CREATE OR REPLACE TABLE cat_atributo (id INT PRIMARY KEY, atributo_codigo VARCHAR(100) NOT NULL);
CREATE OR REPLACE TABLE equ_opcionAtributo (id INT PRIMARY KEY, id_atributo INT NOT NULL,
  opcionAtributo_codigo VARCHAR(100) NOT NULL);
CREATE OR REPLACE TABLE doc_documentoAtributo (id INT PRIMARY KEY, id_documento INT NOT NULL,
  id_atributo INT NOT NULL, id_opcionAtributo INT NOT NULL);
CREATE OR REPLACE VIEW v_doc_documentoAtributo AS
  SELECT d.*, a.atributo_codigo AS cat_atributo_atributo_codigo,
    o.opcionAtributo_codigo AS equ_opcionAtributo_opcionAtributo_codigo
  FROM doc_documentoAtributo d JOIN cat_atributo a ON a.id = d.id_atributo
    JOIN equ_opcionAtributo o ON o.id = d.id_opcionAtributo;

-- What each profile may do on each table (Seguridad), and the general parameters (Aplicacion).
CREATE OR REPLACE TABLE seg_permiso (id_perfil INT NOT NULL, tabla VARCHAR(100) NOT NULL,
  permiso VARCHAR(50) NOT NULL, PRIMARY KEY (id_perfil, tabla, permiso));
CREATE OR REPLACE TABLE gen_parametroGeneral (parametro VARCHAR(100) NOT NULL, grupo VARCHAR(100) NOT NULL,
  valor VARCHAR(500) NOT NULL DEFAULT '', PRIMARY KEY (parametro, grupo));

-- The name that a document is exported under, such as "COT-15".
CREATE OR REPLACE PROCEDURE _nombreArchivoExportar(IN id_documento INT)
  SELECT CONCAT(d.prefijo, '-', d.numero) AS nombrePDF FROM doc_documento d WHERE d.id = id_documento;
