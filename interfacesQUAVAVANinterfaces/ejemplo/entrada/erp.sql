-- Input of the example in the ERP stand-in database "erp" (psql -f).
truncate srona, srocm, sronf, srono, srpg, srps, srobsp, srobsa, srbbssh, srih, srit, oitw, wtr1;
-- two branches of customer 900100 and one of 800200 (inactive, no phone)
insert into srona values ('S001', 'TALLER NORTE', 'CALLE 1 # 2-3', '900100', '', 20240105),
  ('S002', 'TALLER SUR', 'CARRERA 9 # 8-7', '900100', '', 20240105), ('S003', 'FLOTA ANDINA', 'AV 68 # 10-20', '800200', 'I', 20231201);
insert into srocm values ('S001', 'ANA PEREZ'), ('S002', 'LUIS GOMEZ'), ('S003', 'EVA DIAZ');
insert into sronf values ('S001', '6011111'), ('S002', '6012222');
insert into srono values ('S001', 'A'), ('S002', 'A'), ('S003', 'B');
-- R100 exists in samm; R200 is no longer current; A300 is an activity; R400's family F9 is unknown in samm
insert into srpg values ('R100', 'FILTRO DE ACEITE', '', 'COL', 'M1', 'F1', 'F1', '', 20240105),
  ('R200', 'FILTRO DE AIRE', '', 'USA', 'M1', 'F1', 'F1', 'D', 20240105),
  ('A300', 'CAMBIO DE ACEITE', 'Y', 'COL', '', 'F1', '', '', 20240105),
  ('R400', 'CORREA', '', 'COL', 'M9', 'F9', 'F9', '', 20240105);
insert into srps values ('R100', 45.5), ('R200', 30), ('A300', 80), ('R400', 12.25);
-- invoice F0001 of order OTS1: its line R100 matches the OT's item, X999 matches none
insert into srobsp (olcorn, olprdc, oloqty, olcosp) values ('OTS1', 'R100', 4, 2.5), ('OTS1', 'X999', 1, 9);
insert into srih values ('F0001', 'OTS1', 20240112);
-- today's transfers: requisition RQS2 from warehouse B01, return DVS3, and RQS77 that matches no item
insert into srit values ('RQS2', 'R100', 2, 30, 'B01', to_char(now(), 'YYYYMMDD')::numeric, 80000),
  ('DVS3', 'R100', 1, 15, '', to_char(now(), 'YYYYMMDD')::numeric, 93015),
  ('RQS77', 'R100', 5, 75, 'B01', to_char(now(), 'YYYYMMDD')::numeric, 100000);
-- SAP replica: stock of R100 in two warehouses, and the lines of transfer 4
insert into oitw values ('R100', 'B01', 10, 3, 2), ('R100', 'B02', 5, 0, 0);
insert into wtr1 values (4, 0, 'R100', 2, 12.5), (4, 1, 'R500', 1, 7);
