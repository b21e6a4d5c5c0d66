-- SQL Server stand-in: one company's database (LANDADOR or PRUMAR), loaded by schema.sql once for each.
create schema :"db";
set search_path = :"db";

create table arsap (codeslsp varchar(8), nameempl varchar(60));
create table iciloc (cve_art varchar(20), ubicacion varchar(6), existencia numeric(19,4), comprometido numeric(19,4));
create view vw_iciloc as select cve_art, sum(existencia - comprometido) as disp from iciloc group by cve_art;

create table prov_fact_resg (prov_rfc varchar(20), prov_folio varchar(40), prov_resg numeric(18,2), prov_estado char(1),
                             fecha_archivo varchar(8));
-- The custody report: every supplier invoice held against a receipt.
create function sp_cons_inf_resg() returns table (rfc varchar, folio varchar, resguardo numeric, estado char, fecha varchar)
    language sql set search_path from current as 'select prov_rfc, prov_folio, prov_resg, prov_estado, fecha_archivo from prov_fact_resg order by fecha_archivo, prov_rfc, prov_folio';

create table apobl (idvend varchar(12), idinvc varchar(22), dateinvc numeric(9,0), datepaid numeric(9,0), cntbtch int,
                    cntitem int, amtinvctc numeric(19,2), idtrxtype int, swpaid int, amtduetc numeric(19,2),
                    audtdate numeric(9,0), idbank varchar(8));
create table apibh (cntbtch int, cntitem int, textven varchar(60));
create table apven (vendorid varchar(12), textstre4 varchar(60));
create table apibho (cntbtch int, cntitem int, optfield varchar(12), "value" varchar(60));

create table wm_aviso_pago (num_comprob varchar(20), fecha varchar(10), forma_pago varchar(10), num_prov varchar(20),
                            ean_gener varchar(20), moneda varchar(5), raz_doc_gen varchar(60), raz_soc_prov varchar(100),
                            tipo_docto varchar(10), num_docto varchar(20), importe numeric(19,2), ajuste numeric(19,2),
                            descuento numeric(19,2), fecha_doc varchar(10), ean_tienda varchar(20), clave varchar(10),
                            folio varchar(20), orden_comp varchar(20), fechareg varchar(16));

-- Each chain: its staging table of INF lines, its orders table and its insert procedure.
create table txt_orden_comp_ched (linea varchar(1000), estatus char(1), id serial);
create table txt_orden_comp_wm (like txt_orden_comp_ched including all);
create table txt_orden_comp_cf (like txt_orden_comp_ched including all);
create table txt_orden_comp_heb (like txt_orden_comp_ched including all);
create table txt_orden_comp_liv (like txt_orden_comp_ched including all);
create table txt_orden_comp_sor (like txt_orden_comp_ched including all);
create table txt_orden_comp_ph (like txt_orden_comp_ched including all);
create table txt_chedraui (num_ped varchar(20), fecha_oc date, fecha_canc date, upc varchar(20), cant_oc numeric(12,2),
                           empaque numeric(12,2), precio numeric(19,4), fecha_reg timestamp default localtimestamp,
                           estatus char(1) default '0');
create table txt_walmart (like txt_chedraui including all);
create table txt_cityfresco (like txt_chedraui including all);
create table txt_heb (like txt_chedraui including all);
create table txt_liverpool (like txt_chedraui including all);
create table txt_soriana (like txt_chedraui including all);
create table txt_palacioh (like txt_chedraui including all);
create function txt_chedraui1() returns void language sql set search_path from current as $$select public.txt_load('txt_orden_comp_ched', 'txt_chedraui', '&', 0)$$;
create function txt_walmart1() returns void language sql set search_path from current as $$select public.txt_load('txt_orden_comp_wm', 'txt_walmart', '&', 0)$$;
create function txt_cityfresco1() returns void language sql set search_path from current as $$select public.txt_load('txt_orden_comp_cf', 'txt_cityfresco', '&', 0)$$;
create function txt_ins_heb() returns void language sql set search_path from current as $$select public.txt_load('txt_orden_comp_heb', 'txt_heb', '&', 0)$$;
create function txt_liverpool1() returns void language sql set search_path from current as $$select public.txt_load('txt_orden_comp_liv', 'txt_liverpool', '&', 5)$$;
create function txt_soriana1() returns void language sql set search_path from current as $$select public.txt_load('txt_orden_comp_sor', 'txt_soriana', '&', 0)$$;
create function txt_phierro1() returns void language sql set search_path from current as $$select public.txt_load('txt_orden_comp_ph', 'txt_palacioh', ',', 0)$$;

create view vw_octiendastxt as
select o.origen, o.num_ped as num_oc, o.upc, o.cant_oc, o.empaque, o.precio, o.fecha_oc, o.fecha_canc, o.fecha_reg, o.estatus
  from (select 'CHD' as origen, * from txt_chedraui union all select 'WAL', * from txt_walmart
        union all select 'CTF', * from txt_cityfresco union all select 'HEB', * from txt_heb
        union all select 'LIV', * from txt_liverpool union all select 'SOR', * from txt_soriana
        union all select 'PHIE', * from txt_palacioh) o;
create view vw_octiendastxt_status as select origen, num_oc, fecha_reg, estatus from vw_octiendastxt;
