-- The database objects MonitorOC's SQL names, for the SQL Server stand-in on PostgreSQL.
-- Each SQL Server database is a schema (datamart, landador, prumar); dbo's functions live in
-- schema dbo; public holds the T-SQL built-ins the statements call. No sample data.

-- T-SQL built-ins and SQL Server's implicit conversions used by the statements.
create function public.getdate() returns timestamp language sql stable as 'select localtimestamp';
create function public.space(n int) returns text language sql immutable as 'select repeat('' '', n)';
create function public.len(s text) returns int language sql immutable as 'select length(rtrim(s))';
create function public.isnull(a anycompatible, b anycompatible) returns anycompatible language sql immutable as 'select coalesce(a, b)';
create function public.charindex(f text, s text) returns int language sql immutable as 'select strpos(s, f)';
create function public.isnumeric(s text) returns int language sql immutable
    as $$select case when s ~ '^\s*[-+]?(\d+\.?\d*|\.\d+)\s*$' then 1 else 0 end$$;
create function public.dateadd(unit text, n int, d timestamp) returns timestamp language sql immutable
    as $$select d + n * case lower(unit) when 'dd' then interval '1 day' when 'day' then interval '1 day'
                                         when 'mm' then interval '1 month' when 'hh' then interval '1 hour' end$$;
create function public.datediff(unit text, a timestamp, b timestamp) returns int language sql immutable
    as $$select case lower(unit) when 'dd' then b::date - a::date when 'day' then b::date - a::date end$$;
-- FORMAT(n, '#,###'): thousands separated, no decimals, and nothing for 0.
create function public.format(n numeric, fmt text) returns text language sql immutable
    as $$select case when round(n) = 0 then '' else to_char(round(n), 'FM999,999,999,999,999') end$$;
-- + between strings joins them; NULL in, NULL out.
create function public.tsql_concat(a text, b text) returns text language sql immutable strict as 'select a || b';
create operator public.+ (leftarg = text, rightarg = text, function = public.tsql_concat);
-- A char compared with a number is read as a number.
create function public.tsql_ge(a text, b numeric) returns boolean language sql immutable strict as 'select a::numeric >= b';
create function public.tsql_le(a text, b numeric) returns boolean language sql immutable strict as 'select a::numeric <= b';
create operator public.>= (leftarg = text, rightarg = numeric, function = public.tsql_ge);
create operator public.<= (leftarg = text, rightarg = numeric, function = public.tsql_le);
-- A char stored into an int column.
create cast (bpchar as integer) with inout as assignment;

create schema dbo;
create function dbo.fnzeroleft(s text, n int) returns text language sql immutable as 'select lpad(trim(s), n, ''0'')';
create function dbo.fnsplitstring(s text, d text) returns table (item text) language sql immutable
    as 'select unnest(string_to_array(s, d))';
-- The customer's name without its company-type suffix (S.A. de C.V. and the like).
create function dbo.fnrazonsoc(s text) returns text language sql immutable
    as $$select trim(regexp_replace(trim(s), ',?\s+S\.?\s?A\.?( DE C\.?\s?V\.?)?$|,?\s+S\.? DE R\.?\s?L\.?( DE C\.?\s?V\.?)?$', '', 'i'))$$;
create function dbo.fnfmtamnt(n numeric, symbol text) returns text language sql immutable
    as $$select symbol || to_char(n, 'FM999,999,999,990.00')$$;

-- Staged INF lines of one chain into its orders table, in the order they came. An order header
-- is the order number, the order date, the campaign start and the due date (dates yyMMdd or
-- yyyyMMdd; Liverpool's order date comes after five more characters); the detail lines after it
-- carry the order number, UPC, boxes ordered, pieces per pack and price.
create function public.txt_load(staging text, orders text, delim text, skip int) returns void language plpgsql as $$
declare
    r record; f text[]; num text; d_oc date; d_canc date;
begin
    for r in execute format('select linea from %I where estatus = ''0'' order by id', staging) loop
        f := string_to_array(trim(r.linea), delim);
        if array_length(f, 1) >= 4 and trim(f[3]) ~ '^(\d{6}|\d{8})$' and trim(f[4]) ~ '^(\d{6}|\d{8})$' then
            num := trim(f[1]);
            d_oc := public.txt_date(substr(f[2], skip + 1));
            d_canc := public.txt_date(f[4]);
        elsif array_length(f, 1) >= 5 and num is not null then
            execute format('insert into %I (num_ped, fecha_oc, fecha_canc, upc, cant_oc, empaque, precio) values ($1, $2, $3, $4, $5, $6, $7)', orders)
                using num, d_oc, d_canc, trim(f[2]), trim(f[3])::numeric, trim(f[4])::numeric, trim(f[5])::numeric;
        end if;
    end loop;
    execute format('update %I set estatus = ''1''', staging);
end $$;
create function public.txt_date(s text) returns date language sql immutable
    as $$select to_date(case when length(trim(s)) = 6 then '20' || trim(s) else trim(s) end, 'YYYYMMDD')$$;

create schema datamart;
set search_path = datamart;

create table configuracion (tipo varchar(10), nombre varchar(50), regla varchar(20), descrip varchar(100),
                            valor varchar(200), req int, ref_id int);
create table estructura (estr_id int, clave varchar(20), nombre varchar(100), descrip varchar(100));
create table catalogos (tipo varchar(10), clave varchar(20), descrip varchar(100), estatus int);
create table calendario (fecha date, strfecha char(8), dia_sem int);
create table articulos (cve_art varchar(20), upc varchar(20), descrip varchar(100), seccion varchar(10));
create table orders_hdr ("source" varchar(10), ponumber varchar(20), ordnumber varchar(22), customer varchar(12),
                         bilname varchar(60), shipto varchar(6), shplocation varchar(60), shpname varchar(60),
                         salesper1 varchar(8), reference varchar(60), items int, grcbase1 numeric(19,2) default 0,
                         winbase1 numeric(19,2) default 0, orderdate numeric(9,0), orddate numeric(9,0),
                         entereddate timestamp, invnumber varchar(22), invdate numeric(9,0), "status" varchar(20),
                         shproute varchar(20), shipdate timestamp, shipment int, evidence varchar(60) default '');
create table orders_txt (origen varchar(10), num_oc varchar(20), fecha_oc varchar(8), fecha_canc varchar(8),
                         upc varchar(20), cant_oc numeric(12,2), empaque numeric(12,2), precio_oc numeric(19,2),
                         fecha_reg timestamp, estatus char(1));
create table gestion_oc (tienda varchar(20), num_oc varchar(20), pcnt_oc int);
create table hist_seguim_vtas (hist_id serial, tipo varchar(5), fecha_oc varchar(20), origen varchar(10), num_oc varchar(20),
                               num_ov varchar(30), serv int, aba numeric(19,2), vin numeric(19,2), factura varchar(30),
                               pre_ruta varchar(20), cita varchar(30), evidencia varchar(60),
                               fecha_reg timestamp default localtimestamp);
create table bitacora (id serial, fecha timestamp default localtimestamp, tipo varchar(10), nombre varchar(50),
                       segmento varchar(50), clave varchar(200), descrip varchar(300), columna varchar(20),
                       valor varchar(100), valor_ant varchar(100));
create table pedimentos_hdr (pedimento varchar(30), clave varchar(10), fecha_entrada date, aduana varchar(20),
                             tipo_cambio numeric(18,6), tc_origen numeric(18,5), dta numeric(18,2), igi_enc numeric(18,2),
                             iva_enc numeric(18,2), ieps_265_enc numeric(18,2), ieps_30_enc numeric(18,2),
                             ieps_53_enc numeric(18,2), ieps_cuota numeric(18,2), fecha_reg timestamp, estatus char(1),
                             archivo varchar(200));
create table pedimentos_det (pedimento varchar(30), partida int, descripcion varchar(200), iva numeric(18,2),
                             pcnt_iva numeric(9,4), igi_ige numeric(18,2), pcnt_igi_ige numeric(9,4), ieps numeric(18,2),
                             pcnt_ieps numeric(9,4), ieps_cuota numeric(18,2), marbetes varchar(2000));
create table pedimentos_marb (pedimento_g1 varchar(30), serie varchar(2), rango_ini varchar(20), rango_fin varchar(20),
                              fecha_carga timestamp);

-- One line a run in the log.
create function dm_bitacora(p_tipo text, p_nombre text, p_segmento text, p_clave text, p_descrip text,
                            p_columna text, p_valor text, p_valor_ant text default null) returns void language sql as $$
    insert into datamart.bitacora (tipo, nombre, segmento, clave, descrip, columna, valor, valor_ant)
    values (p_tipo, p_nombre, p_segmento, p_clave, p_descrip, p_columna, p_valor, p_valor_ant)$$;

\set db landador
\ir company.sql
\set db prumar
\ir company.sql

set search_path = datamart;
-- Each company's chain orders not yet in ORDERS_TXT, with the line amount boxes x pack x price.
create function dm_insert_orders_txt() returns void language sql as $$
    insert into datamart.orders_txt (origen, num_oc, fecha_oc, fecha_canc, upc, cant_oc, empaque, precio_oc, fecha_reg, estatus)
    select o.origen, o.num_oc, to_char(o.fecha_oc, 'YYYYMMDD'), to_char(o.fecha_canc, 'YYYYMMDD'), o.upc, o.cant_oc,
           o.empaque, o.cant_oc * o.empaque * o.precio, o.fecha_reg, o.estatus
      from (select * from landador.vw_octiendastxt union all select * from prumar.vw_octiendastxt) o
     where not exists (select 1 from datamart.orders_txt t where t.origen = o.origen and t.num_oc = o.num_oc and t.upc = o.upc)$$;

-- The loaded orders by day: pending (proc 0, '***') until a sales order names them.
create view vw_monitortxt as
select case when h.ordnumber is null then 0 else 1 end as "proc", min(t.fecha_reg) as fecha_carga, t.origen, t.num_oc,
       t.fecha_oc, coalesce(max(c.descrip), t.origen) as destino, coalesce(h.ordnumber, '*** pendiente') as ord_venta,
       sum(t.precio_oc) as monto, min(t.estatus) as estatus, to_char(min(t.fecha_reg), 'YYYYMMDD') as fecha_reg
  from orders_txt t
  left join orders_hdr h on h.ponumber = t.num_oc and left(h."source", 3) = left(t.origen, 3)
  left join configuracion c on c.tipo = 'DAT' and c.nombre = 'MONITOR_OC' and c.regla = t.origen
 group by t.origen, t.num_oc, t.fecha_oc, h.ordnumber, to_char(t.fecha_reg, 'YYYYMMDD');
