-- Rows of the example: a list report (100) with its filter id_documento, a default option and two
-- origin procedures, the second reshaped by "s_dividirOrigenDato(2)".
-- Loaded by: bash stubs/mariadb.sh ejemplo/ejemplo.sql
INSERT INTO rep_reporte VALUES (100, 'Items del documento', 'itemsDocumento', 0);
INSERT INTO rep_campoReporte VALUES (100, 100, 'id_documento', 'doc_documento', 0);
INSERT INTO rep_opcionReporte VALUES (100, 100, 'pdf', 'formato', 1);
INSERT INTO rep_origenDato VALUES (100, 100, 'p_ejemplo_items', NULL, 30),
  (101, 100, 'p_ejemplo_etiquetas', 's_dividirOrigenDato(2)', 30);
INSERT INTO doc_documento VALUES (70, 'COT', 70), (71, 'COT', 71);
INSERT INTO doc_itemDocumento VALUES (701, 70, 2), (702, 70, 5), (703, 70, 1.5), (711, 71, 4);
CREATE OR REPLACE PROCEDURE p_ejemplo_items(IN id_documento INT, IN id_usuario INT)
  SELECT i.id, i.cantidadPlaneado FROM doc_itemDocumento i WHERE i.id_documento = id_documento ORDER BY i.id;
CREATE OR REPLACE PROCEDURE p_ejemplo_etiquetas(IN id_documento INT, IN id_usuario INT)
  SELECT CONCAT(d.prefijo, '-', d.numero, '/', i.id) AS etiqueta FROM doc_itemDocumento i
  JOIN doc_documento d ON d.id = i.id_documento WHERE i.id_documento = id_documento ORDER BY i.id;
