-- Stand-in for the ERPs' databases (not served), as one PostgreSQL database "erp":
-- the AS400 (ASW, client telrezo, read over IBM.Data.DB2.iSeries) and UNO (client jalvenia,
-- read over ODBC) tables that the sync clients read and write, and the SAP replica (client
-- cylanix) with its stored procedures sp_bodegasxitem and sp_costosXtraslado as functions.
-- Structure only. Names are unquoted, so they fold to lower case (NANUM is nanum).

-- customers' branches (NA), their contact (CM), phone (NF) and classification (NO)
create table srona (nanum varchar(10) not null, naname varchar(40) not null default '',
  naadr2 varchar(40) not null default '', natreg varchar(20) not null default '',
  nastat varchar(1) not null default '', nadtlm numeric(8) not null default 0);
create table srocm (cmnum varchar(10) not null, cmcont varchar(40) not null default '');
create table sronf (nfnum varchar(10) not null, nfphno varchar(20));
create table srono (nonum varchar(10) not null, noshan varchar(20) not null default '');

-- products (PG) and their sale prices (PS)
create table srpg (pgprdc varchar(20) not null, pgdesc varchar(40) not null default '',
  pgficc varchar(1) not null default '', pgcoun varchar(3) not null default '',
  pgpca3 varchar(10) not null default '', pgpca4 varchar(10) not null default '',
  pgpca6 varchar(10) not null default '', pgstat varchar(1) not null default '',
  pgdtlm numeric(8) not null default 0);
create table srps (psprdc varchar(20) not null, psasp1 numeric(15,2) not null default 0);

-- orders sent by samm: lines (OL), header (SROBSA) and line texts (SRBBSSH)
create table srobsp (olcorn varchar(20) not null, olprdc varchar(20) not null,
  oloqty numeric(11,3) not null default 0, ollin6 numeric(5) not null default 0,
  olsalp numeric(15,4) not null default 0, oldcpr numeric(7,2) not null default 0,
  olcosp numeric(15,4) not null default 0, olqt15 numeric(11,3) not null default 0);
create table srobsa (oacorn varchar(20) not null, oacuno varchar(10) not null default '',
  oadate numeric(8) not null default 0);
create table srbbssh (shcorn varchar(20) not null, shprdc varchar(20) not null default '',
  shtext varchar(60) not null default '');

-- invoices (IH) of those orders, by the order's reference
create table srih (ihinvn varchar(10) not null, ihcorn varchar(20) not null,
  ihdate numeric(8) not null default 0);

-- stock transfers (IT): reference (document prefix + number), product, quantity, cost,
-- source warehouse, date yyyyMMdd and time HHmmss
create table srit (ittext varchar(20) not null, itprdc varchar(20) not null,
  itqty numeric(11,3) not null default 0, itcova numeric(15,4) not null default 0,
  itsrom varchar(10) not null default '', itdate numeric(8) not null, ittime numeric(6) not null);

-- SAP replica: stock per item and warehouse (OITW), lines of transfers (WTR1)
create table oitw (itemcode varchar(20) not null, whscode varchar(8) not null,
  onhand numeric(19,6) not null default 0, iscommited numeric(19,6) not null default 0,
  onorder numeric(19,6) not null default 0);
create table wtr1 (docentry int not null, linenum int not null, itemcode varchar(20) not null,
  quantity numeric(19,6) not null default 0, stockprice numeric(19,6) not null default 0);

-- The replica's stored procedures. Npgsql calls them with named arguments quoted as cylanix
-- names them after the '@', so the parameter names keep their case.
create function sp_bodegasxitem("p_itemCode" varchar, "p_itemWareHouse" varchar)
returns table (itemcode varchar, whscode varchar, onhand numeric, iscommited numeric,
  onorder numeric, disponible numeric) language sql as $$
  select itemcode, whscode, onhand, iscommited, onorder, onhand - iscommited
  from oitw where itemcode = "p_itemCode" and whscode = "p_itemWareHouse" $$;

create function sp_costosXtraslado("p_docentry" int)
returns table (itemcode varchar, cantidad numeric, "costoUnitario" numeric) language sql as $$
  select itemcode, quantity, stockprice from wtr1 where docentry = "p_docentry" order by linenum $$;
