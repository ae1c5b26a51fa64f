-- Rows and procedures of the tests, loaded after the schema: bash stubs/mariadb.sh tests/datos.sql
INSERT INTO rep_reporte VALUES (1, 'Listado de ventas', 'ventas', 0), (2, 'Listado con falla', 'falla', 0),
  (3, 'Orden de compra', 'orden', 1), (4, 'Ejecucion', 'eje', 0), (5, 'Ventas por mes', 'p_ind_ventas', 0),
  (6, 'Top', 'p_ind_top', 0), (7, 'Torta', 'p_ind_torta', 0), (8, 'Escala', 'p_ind_escala', 0),
  (9, 'Columnas', 'p_ind_columnas', 0), (10, 'Reporte de O''Brien', 'o''brien', 0);
INSERT INTO rep_campoReporte VALUES (11, 1, 'id_documento', 'doc_documento', 0),
  (21, 2, 'id_documento', 'doc_documento', 0), (31, 3, 'id', 'doc_documento', 0),
  (32, 3, 'id_documento', 'doc_documento', 0), (33, 3, 'id', 'doc_documento', 1), (34, 3, 'fecha', '', 0),
  (41, 4, 'id_documento', 'doc_documento', 0), (51, 5, 'anio', '', 0);
INSERT INTO rep_opcionReporte VALUES (1, 1, 'x', 'A', 1), (2, 1, 'y', 'B', 1), (3, 1, 'z', 'C', 0);
INSERT INTO rep_origenDato VALUES (1, 1, 'p_items', NULL, 30), (2, 1, 'p_items_id', 's_dividirOrigenDato(2)', 30),
  (3, 2, 'p_items', NULL, 30), (4, 2, 'p_falla', NULL, 30), (5, 4, 'p_items', NULL, 30), (6, 4, 'p_items_id', NULL, 30);
INSERT INTO rep_indicador (id, id_reporte, indicador_codigo) VALUES (50, 5, '1_kg'), (60, 6, '1_u'),
  (70, 7, '2_%'), (80, 8, '2_$'), (90, 9, '3_u');
INSERT INTO doc_documento VALUES (7, 'COT', 15), (20, 'COT', 16);
INSERT INTO doc_itemDocumento VALUES (71, 7, 2), (72, 7, 5), (81, 8, 9), (201, 20, 2);
INSERT INTO gen_parametroGeneral VALUES ('decimalesFloat', 'general', '1');
INSERT INTO seg_permiso VALUES (1, 'doc_documento', 'exportar'), (2, 'doc_documento', 'ver');
INSERT INTO doc_condicion VALUES (1, 'Forma de pago'), (2, 'Garantia');
-- A quotation (document 20): a kit (tempario 100), additional equipment (tempario 102), parts.
INSERT INTO cat_subtipoCatalogo VALUES (5, 1, 'REPUESTOS'), (6, 2, 'MOTORES');
INSERT INTO cat_catalogo VALUES (100, 1, 'Kit bomba', 'K-100'), (101, 5, 'Sello', 'S-101'),
  (102, 2, 'Equipo extra', 'E-102'), (103, 6, 'Motor', 'M-103'), (104, 5, 'Aceite', 'A-104');
INSERT INTO cat_detalleTempario VALUES (1, 102, 101, 0), (2, 102, 103, 4);
INSERT INTO doc_documento_catalogo_tempario VALUES (1, 20, 201, 100), (2, 20, 205, 102);
INSERT INTO cat_atributo VALUES (1, 'MEquipos');
INSERT INTO equ_opcionAtributo VALUES (1, 1, 'F_12.5');
INSERT INTO doc_documentoAtributo VALUES (1, 20, 1, 1);

CREATE OR REPLACE PROCEDURE p_items(IN id_documento INT, IN id_usuario INT)
  SELECT i.id, i.cantidadPlaneado * 10 AS valor, id_usuario AS usuario FROM doc_itemDocumento i
  WHERE i.id_documento = id_documento ORDER BY i.id;
CREATE OR REPLACE PROCEDURE p_items_id(IN id_documento INT, IN id_usuario INT)
  SELECT i.id FROM doc_itemDocumento i WHERE i.id_documento = id_documento ORDER BY i.id;
CREATE OR REPLACE PROCEDURE p_falla(IN id_documento INT, IN id_usuario INT)
  SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'origen sin datos';
DELIMITER //
CREATE OR REPLACE PROCEDURE p_ind_ventas(IN anio INT) BEGIN
  SELECT 'A' AS serie1, CONCAT('ene-', anio) AS periodo, 12.345 AS valor
    UNION ALL SELECT 'B', CONCAT('ene-', anio), 2.5 UNION ALL SELECT 'A', CONCAT('feb-', anio), 7.777;
  SELECT 'A' AS serie1 UNION ALL SELECT 'B';
  SELECT 22.622 AS total;
END //
CREATE OR REPLACE PROCEDURE p_ind_top() BEGIN
  SELECT 'A' AS serie1, 'ene' AS periodo, 10.44 AS valor UNION ALL SELECT 'B', 'ene', 8
    UNION ALL SELECT 'C', 'ene', 3 UNION ALL SELECT 'D', 'ene', 1 UNION ALL SELECT 'A', 'feb', 4;
  SELECT 'A' AS serie1 UNION ALL SELECT 'B' UNION ALL SELECT 'C' UNION ALL SELECT 'D';
END //
CREATE OR REPLACE PROCEDURE p_ind_torta() BEGIN
  SELECT 'B' AS serie1, 50 AS valor UNION ALL SELECT 'A', 30 UNION ALL SELECT 'C', 20;
  SELECT 'B' AS serie1, 50 AS valor UNION ALL SELECT 'A', 30 UNION ALL SELECT 'C', 20;
END //
CREATE OR REPLACE PROCEDURE p_ind_escala() BEGIN
  SELECT 'A' AS serie1;
  SELECT 'A' AS serie1, 4000000.0 AS valor UNION ALL SELECT 'B', 2500000;
END //
CREATE OR REPLACE PROCEDURE p_ind_columnas() BEGIN
  SELECT 'A' AS serie1 UNION ALL SELECT 'B';
  SELECT 'A' AS serie1, 'ene' AS periodo, 5 AS valor UNION ALL SELECT 'B', 'ene', 6 UNION ALL SELECT 'A', 'feb', 7;
END //
DELIMITER ;
