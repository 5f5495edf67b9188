-- Input of the example in the system's database "samm" (psql -f): what samm holds before the jobs run.
-- Rows of an earlier run (uid '0000-ejemplo', the example's licencia) go first.
set search_path = dbo;
do $$ declare t text; begin
  foreach t in array array['ter_tercero','ter_sucursal','gen_familia','gen_bodega','cat_marca','cat_catalogo',
    'cat_catalogo_repuesto','cat_catalogo_actividad','doc_tipodocumento','doc_estadotipodocumento','doc_documento',
    'doc_itemdocumento','doc_historialestado'] loop
    execute format('delete from %I where uid = %L', t, '0000-ejemplo');
  end loop; end $$;
delete from gen_config where modulo = 'interfaz';
insert into gen_config (uid, eid, modulo, config, valor) values
  ('0000-ejemplo', '01', 'interfaz', 'fechatraslados', to_char(now() - interval '1 day', 'YYYYMMDD') || '000000');
insert into gen_familia (id, uid, eid, familia, familia_codigo) values (9001, '0000-ejemplo', '01', 'Filtros', 'F1');
insert into gen_bodega (id, uid, eid, bodega, bodega_codigo) values (9001, '0000-ejemplo', '01', 'Principal', 'B01');
insert into cat_marca (id, uid, eid, marca, marca_codigo) values (9001, '0000-ejemplo', '01', 'Marca uno', 'M1');
insert into cat_catalogo (id, uid, eid, catalogo, catalogo_codigo, codigoinventario, precioventa, id_familia, id_subtipocatalogo)
  values (9001, '0000-ejemplo', '01', 'Filtro de aceite', 'R100', 'R100', 40, 9001, 3);
insert into cat_catalogo_repuesto (id, uid, eid, catalogo_repuesto, vigente) values (9001, '0000-ejemplo', '01', 'Filtro de aceite', true);
-- types: work order (2), quotation (3), requisition, return and transfer; their states
insert into doc_tipodocumento (id, uid, eid, tipodocumento, tipodocumento_codigo) values
  (9002, '0000-ejemplo', '01', 'Orden de trabajo', 'OTS'), (9003, '0000-ejemplo', '01', 'Cotización', 'COT'),
  (9004, '0000-ejemplo', '01', 'Requisición', 'RQS'), (9005, '0000-ejemplo', '01', 'Devolución', 'DVS'),
  (9006, '0000-ejemplo', '01', 'Traslado', 'TRS');
insert into doc_estadotipodocumento (id, uid, eid, estadotipodocumento, estadotipodocumento_codigo, id_tipodocumento) values
  (9001, '0000-ejemplo', '01', 'Abierta', 'ABI', 9002), (9002, '0000-ejemplo', '01', 'Facturada', 'FAC', 9002),
  (9003, '0000-ejemplo', '01', 'Cerrado', 'CER', 9006), (9004, '0000-ejemplo', '01', 'No enviado', 'NOE', 9006),
  (9005, '0000-ejemplo', '01', 'Aprobada', 'APR', 9003), (9006, '0000-ejemplo', '01', 'No enviada', 'NOE', 9003);
-- documents OTS1, COT5, RQS2, DVS3, TRS4; the requisition, return and transfer items come from the OT's item
insert into doc_documento (id, uid, eid, id_tipodocumento, id_estadotipodocumento, prefijo, documento_numero) values
  (9001, '0000-ejemplo', '01', 9002, 9001, 'OTS', 1), (9002, '0000-ejemplo', '01', 9004, 0, 'RQS', 2),
  (9003, '0000-ejemplo', '01', 9005, 0, 'DVS', 3), (9004, '0000-ejemplo', '01', 9006, 0, 'TRS', 4),
  (9005, '0000-ejemplo', '01', 9003, 0, 'COT', 5);
insert into doc_itemdocumento (id, uid, eid, id_documento, id_catalogo, id_itemdocumento, cantidadplaneado, valorunitarioplaneado) values
  (9001, '0000-ejemplo', '01', 9001, 9001, 0, 4, 40), (9002, '0000-ejemplo', '01', 9002, 9001, 9001, 2, 40),
  (9003, '0000-ejemplo', '01', 9003, 9001, 9001, 1, 40), (9004, '0000-ejemplo', '01', 9004, 9001, 9002, 2, 40);
