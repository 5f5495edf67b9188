-- Schema of the system's database (PostgreSQL). Every table has id, uid, eid (company) and active; each
-- view_<table> adds, for every column id_<ref>[_<suffix>], the referenced row's columns named
-- <ref table>[_<suffix>]_<column> (a table's own id_<name> is its parent: <table>_padre_<column>).
drop schema if exists dbo cascade;
create schema dbo;
set search_path = dbo;

-- Columns are given as "name type" with type i (integer), d (double), s (text), b (boolean) or t (timestamp).
create function s_tabla(p_tabla text, p_columnas text) returns void language plpgsql as $$
begin
  execute format('create table %I (id serial primary key, uid text not null default '''', eid text not null default '''', active int not null default 1, %s)', p_tabla,
    regexp_replace(regexp_replace(regexp_replace(regexp_replace(regexp_replace(p_columnas,
      ' i(,|$)', ' int not null default 0\1', 'g'), ' d(,|$)', ' double precision not null default 0\1', 'g'),
      ' s(,|$)', ' text not null default ''''\1', 'g'), ' b(,|$)', ' boolean not null default false\1', 'g'),
      ' t(,|$)', ' timestamp not null default now()\1', 'g'));
end $$;

select s_tabla('gen_empresa', 'empresa s');
select s_tabla('gen_config', 'modulo s, config s, valor s');
select s_tabla('gen_familia', 'familia s, familia_codigo s');
select s_tabla('gen_moneda', 'moneda s, abreviatura s');
select s_tabla('gen_impuesto', 'impuesto s, valor d');
select s_tabla('gen_bodega', 'bodega s, bodega_codigo s');
select s_tabla('gen_preferencia', 'id_usuario i, preferencia s, valor s');
select s_tabla('gen_adjunto', 'tabla s, id_registro i, adjunto s, ruta s');
select s_tabla('seg_rol', 'rol s');
select s_tabla('seg_usuario', 'usuario s, id_rol i');
select s_tabla('seg_permiso', 'id_rol i, funcionalidad s, accion s, id_tipodocumento i');
select s_tabla('ter_tercero', 'escliente b, id_estadotercero i, id_naturalezatercero i, id_zona i, direccion s, tercero s, tercero_nit s, tercero_codigo s, contacto s, telefono s, clasificacion s, email s, fax s');
select s_tabla('ter_sucursal', 'id_tercero i, id_zona i, contacto s, direccion s, email s, fax s, sucursal s, sucursal_codigo s, telefono s');
select s_tabla('cat_marca', 'marca s, marca_codigo s');
select s_tabla('cat_subtipocatalogo', 'subtipocatalogo s, id_tipocatalogo i');
select s_tabla('cat_catalogo', 'catalogo s, catalogo_codigo s, codigoinventario s, precioventa d, esnacional b, id_familia i, id_subtipocatalogo i, id_tipocatalogo i, id_impuesto i, fechacreacion t');
select s_tabla('cat_catalogo_equipo', 'catalogo_equipo s');
select s_tabla('cat_catalogo_repuesto', 'catalogo_repuesto s, id_marca i, vigente b');
select s_tabla('cat_catalogo_actividad', 'catalogo_actividad s, duracionestimada d');
select s_tabla('cat_listaprecio', 'listaprecio s, id_moneda i, paracompra b');
select s_tabla('cat_catalogo_listaprecio', 'id_listaprecio i, id_catalogo i, porcdto d, catalogo_listaprecio s');
select s_tabla('ter_tercero_listaprecio', 'id_tercero i, id_listaprecio i');
select s_tabla('equ_equipo', 'equipo s, equipo_serial s');
select s_tabla('doc_tipodocumento', 'tipodocumento s, tipodocumento_codigo s, essalida b');
select s_tabla('doc_subtipodocumento', 'subtipodocumento s, id_tipodocumento i, mostrarvaloresejecutados b, verincoterm b, valurgente b');
select s_tabla('doc_estadotipodocumento', 'estadotipodocumento s, estadotipodocumento_codigo s, id_tipodocumento i');
select s_tabla('doc_documento', 'id_tipodocumento i, id_subtipodocumento i, id_estadotipodocumento i, id_moneda i, id_tercero_cliente i, id_tercero_proveedor i, id_equipo i, prefijo s, documento_numero i, documento_codigo s, fecha_fh t, totalplaneado d, costoplaneado d, ivaplaneado d, total d, costo d');
select s_tabla('doc_historialestado', 'id_documento i, id_estadotipodocumento i, descripcion s, fecha t');
select s_tabla('doc_incoterm', 'incoterm s');
select s_tabla('doc_itemdocumento', 'id_documento i, id_catalogo i, id_itemdocumento_superior i, id_itemdocumento i, id_bodega i, id_listaprecio i, id_incoterm i, itemdocumento s, detalle s, cantidadplaneado d, cantidadejecutado d, valorunitarioplaneado d, porcdto d, porciva d, subtotalplaneado d, subtotalejecutado d, dtoplaneado d, dtoejecutado d, ivaplaneado d, ivaejecutado d, totalplaneado d, totalejecutado d, costoplaneado d, costoejecutado d, cantauxiliar d, esurgente b');
select s_tabla('doc_subtipolectura', 'id_subtipodocumento i, id_subtipodocumento_origen i');
select s_tabla('doc_pendientedocumento', 'id_documento i');
select s_tabla('doc_pendientedocumento_doc_itemdocumento', 'id_pendientedocumento i, id_itemdocumento i');

do $$
declare
  v_tabla text; v_columna text; v_ref text; v_prefijo text; v_campos text; v_uniones text; n int;
begin
  for v_tabla in select table_name from information_schema.tables where table_schema = 'dbo' and table_type = 'BASE TABLE' loop
    v_campos := 't.*'; v_uniones := ''; n := 0;
    for v_columna in select column_name from information_schema.columns where table_schema = 'dbo' and table_name = v_tabla and column_name like 'id\_%' order by ordinal_position loop
      select table_name into v_ref from information_schema.tables where table_schema = 'dbo' and table_type = 'BASE TABLE' and substr(table_name, position('_' in table_name) + 1) = substr(v_columna, 4);
      v_prefijo := v_ref || case when v_ref = v_tabla then '_padre_' else '_' end;
      if v_ref is null and substr(v_columna, 4) ~ '_' then
        select table_name into v_ref from information_schema.tables where table_schema = 'dbo' and table_type = 'BASE TABLE' and substr(table_name, position('_' in table_name) + 1) = regexp_replace(substr(v_columna, 4), '_[^_]+$', '');
        v_prefijo := v_ref || '_' || regexp_replace(v_columna, '^.*_', '') || '_';
      end if;
      if v_ref is not null then
        n := n + 1;
        v_uniones := v_uniones || format(' left join %I j%s on j%s.id = t.%I', v_ref, n, n, v_columna);
        select v_campos || string_agg(format(', j%s.%I as %I', n, column_name, v_prefijo || column_name), '' order by ordinal_position) into v_campos
          from information_schema.columns where table_schema = 'dbo' and table_name = v_ref;
      end if;
    end loop;
    execute format('create view %I as select %s from %I t%s', 'view_' || v_tabla, v_campos, v_tabla, v_uniones);
  end loop;
end $$;

create view view_doc_documento_solicitud as select * from view_doc_documento where id_tipodocumento = 1;
create view view_doc_documento_ot as select * from view_doc_documento where id_tipodocumento = 2;
create view view_doc_documento_cotizacion as select * from view_doc_documento where id_tipodocumento = 3;

-- What a start needs: the company, a role with rights on the general-settings page, and its user.
insert into gen_empresa (eid, empresa) values ('01', 'empresa');
insert into seg_rol (eid, rol) values ('01', 'administrador');
insert into seg_usuario (eid, usuario, id_rol) values ('01', 'admin', 1);
insert into seg_permiso (eid, id_rol, funcionalidad) values ('01', 1, 'maestros'), ('01', 1, 'gen_config');
