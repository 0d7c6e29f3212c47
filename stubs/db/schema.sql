-- Stands in for the program's SQL Server databases (promosim_zaltemex, analyzing_promotions,
-- autodeal): every table and view that the program's T-SQL names, in one PostgreSQL database
-- (schema public). Names are unquoted, so they fold to lower case as the WebDs rewrite of
-- [names] does. Also the T-SQL functions the SQL calls and a text + text operator.
-- Run by start.sh as the superuser postgres.

------------------------------------------------------------------------------------------------
-- T-SQL semantics that PostgreSQL can hold itself
------------------------------------------------------------------------------------------------
-- bit columns are boolean here; let an integer 0/1 be assigned to them (INSERT ... VALUES (..., 0, ...)).
UPDATE pg_cast SET castcontext = 'a' WHERE castsource = 'int4'::regtype AND casttarget = 'bool'::regtype;
-- T-SQL converts strings on assignment: INSERT INTO #t SELECT DISTINCT '1', ... into an int column.
DO $$
DECLARE s text; t text;
BEGIN
  FOREACH s IN ARRAY ARRAY['text', 'varchar'] LOOP
    FOREACH t IN ARRAY ARRAY['int4', 'int8', 'numeric', 'float8', 'date', 'timestamp'] LOOP
      EXECUTE format('CREATE CAST (%s AS %s) WITH INOUT AS ASSIGNMENT', s, t);
    END LOOP;
  END LOOP;
END $$;

-- String concatenation with +. NULL + 'x' is NULL, as with CONCAT_NULL_YIELDS_NULL.
CREATE FUNCTION tsql_concat(text, text) RETURNS text LANGUAGE sql IMMUTABLE STRICT AS 'SELECT $1 || $2';
CREATE OPERATOR + (LEFTARG = text, RIGHTARG = text, FUNCTION = tsql_concat);

CREATE FUNCTION isnull(anycompatible, anycompatible) RETURNS anycompatible LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, $2)';
CREATE FUNCTION iif(boolean, anycompatible, anycompatible) RETURNS anycompatible LANGUAGE sql IMMUTABLE AS 'SELECT CASE WHEN $1 THEN $2 ELSE $3 END';
CREATE FUNCTION year(timestamp) RETURNS int LANGUAGE sql IMMUTABLE STRICT AS 'SELECT extract(year FROM $1)::int';
CREATE FUNCTION month(timestamp) RETURNS int LANGUAGE sql IMMUTABLE STRICT AS 'SELECT extract(month FROM $1)::int';
CREATE FUNCTION day(timestamp) RETURNS int LANGUAGE sql IMMUTABLE STRICT AS 'SELECT extract(day FROM $1)::int';
CREATE FUNCTION getdate() RETURNS timestamp LANGUAGE sql STABLE AS 'SELECT localtimestamp';
-- LEN ignores trailing blanks.
CREATE FUNCTION len(text) RETURNS int LANGUAGE sql IMMUTABLE STRICT AS 'SELECT length(rtrim($1))';
-- STR(float [, length [, decimals]]): right-aligned in length (10) characters, rounded to decimals (0).
CREATE FUNCTION str(float8, int, int) RETURNS text LANGUAGE sql IMMUTABLE STRICT AS 'SELECT lpad(round($1::numeric, $3)::text, $2)';
CREATE FUNCTION str(float8, int) RETURNS text LANGUAGE sql IMMUTABLE STRICT AS 'SELECT str($1, $2, 0)';
CREATE FUNCTION str(float8) RETURNS text LANGUAGE sql IMMUTABLE STRICT AS 'SELECT str($1, 10, 0)';
CREATE FUNCTION round(float8, int) RETURNS float8 LANGUAGE sql IMMUTABLE STRICT AS 'SELECT round($1::numeric, $2)::float8';
CREATE FUNCTION charindex(text, text) RETURNS int LANGUAGE sql IMMUTABLE STRICT AS 'SELECT strpos($2, $1)';
CREATE FUNCTION space(int) RETURNS text LANGUAGE sql IMMUTABLE STRICT AS 'SELECT repeat('' '', $1)';
CREATE FUNCTION replicate(text, int) RETURNS text LANGUAGE sql IMMUTABLE STRICT AS 'SELECT repeat($1, $2)';
-- The program's own functions (dbo.):
-- the month as the cube sorts and shows it: 1 -> '01.January'.
CREATE FUNCTION getnombremes_gb(int) RETURNS text LANGUAGE sql IMMUTABLE STRICT AS
  'SELECT lpad($1::text, 2, ''0'') || ''.'' || trim(to_char(make_date(2000, $1, 1), ''Month''))';
-- the first day of the month one year before: 2026-06-28 -> 2025-06-01.
CREATE FUNCTION "fechainiciomesunañomenos"(date) RETURNS date LANGUAGE sql IMMUTABLE STRICT AS
  'SELECT (date_trunc(''month'', $1) - interval ''1 year'')::date';

------------------------------------------------------------------------------------------------
-- Users and their access (the user is read at start, no login form)
------------------------------------------------------------------------------------------------
CREATE TABLE usrusuarios (
  iduser text PRIMARY KEY, passuser text NOT NULL, empresa text,
  tablapromociones text NOT NULL, tablaproducto text NOT NULL, segmentocolumn text NOT NULL,
  marcasaccess text NOT NULL DEFAULT '',          -- 'SEAT','FORD' or '' for every brand
  accesscanales boolean NOT NULL DEFAULT false, accessbasketsadmin boolean NOT NULL DEFAULT false,
  accessmysteryshopping text NOT NULL DEFAULT '%', -- '%' all, 'Sin acceso' none, else client types
  acessonlyabovetheline boolean NOT NULL DEFAULT false,
  tema text, opciongraficosinforme boolean NOT NULL DEFAULT false);
CREATE TABLE usraccesspromos (iduser text, dimmed text);             -- promotion types the user sees
CREATE TABLE usrsegmentos (iduser text, segmento text, posseg int);  -- segments and their order
CREATE TABLE usrmercados (iduser text, mercados text);               -- countries
CREATE TABLE usrempresasbasketsusuarios (iduser text, empresa text, marca_basket text);
CREATE TABLE usropciones (iduser text, passuser text, tipo text, valor text);
CREATE TABLE usrconsultas (                                          -- saved queries
  iduser text, passuser text, carpeta text, nombre text,
  anodesde text, mesdesde text, anohasta text, meshasta text, showall boolean,
  tipos_promocion text, paises text, segmentos text, marcas text, modelos text, bodytype text,
  fuel text, puertas text, traccion text, modelyear text, co2 text, cc text, cv text, cambio text,
  plazas text, num_velocidades text, acabados text, versiones text,
  cubov text, cuboh text, cubof text, cubom text, belowtheline text, pounds boolean, targets text);

------------------------------------------------------------------------------------------------
-- Configuration and reference tables
------------------------------------------------------------------------------------------------
CREATE TABLE configuracion (conf_tipo_dato text, conf_codigo text, conf_descripcion text, conf_orden int);
CREATE TABLE paises (cod_pais text PRIMARY KEY, gb text, es text);   -- gb/es: the name in English/Spanish
CREATE TABLE segmentosolap (segmento text PRIMARY KEY, descripcion text);
CREATE TABLE conf_paismarcasfavoritas (cod_pais text, marcas text);  -- marcas: "SEAT","FORD",...
CREATE TABLE conf_codmodels (make text, model text, market_name text, cr text);
CREATE TABLE info_cambio_moneda2 (pais text, moneda text, fecha timestamp, cambio_moneda float8);
CREATE TABLE info_mysteryshopping (country text, pro_id int, date_plan timestamp, client_type text);
CREATE TABLE promociones_targets (cod_pais text, fecha timestamp, pro_id int, id_target int, target text);

------------------------------------------------------------------------------------------------
-- Products (UserInfo.tablaProducto = vista_producto_seg_id): one row per country and version
------------------------------------------------------------------------------------------------
CREATE TABLE vista_producto_seg_id (
  pais text NOT NULL, id int NOT NULL, segmento text, seg1 text, seg2 text, seg3 text, seg4 text, seg5 text,
  marca text, modelo text, version text, modelyear int, bodytype text, plazas int, fuel text,
  traccion text, cambio text, nptas int, num_velocidades int, acabados text, precio numeric(12,2),
  co2 int, cc int, cv int,
  monitorizada_de int DEFAULT 0, monitorizada_es int DEFAULT 0, monitorizada_fr int DEFAULT 0,
  monitorizada_gb int DEFAULT 0, monitorizada_it int DEFAULT 0, monitorizada_pt int DEFAULT 0,
  monitorizada_ru int DEFAULT 0, monitorizada_ne int DEFAULT 0, monitorizada_be int DEFAULT 0,
  monitorizada_cr int DEFAULT 0, monitorizada_tr int DEFAULT 0,
  PRIMARY KEY (pais, id));
-- Costa Rica's local model names
CREATE VIEW cr_vista_producto_seg_id AS
  SELECT p.*, p.modelo AS modelolocal FROM vista_producto_seg_id p WHERE p.pais = 'CR';

------------------------------------------------------------------------------------------------
-- Promotions (UserInfo.tablaPromociones = vista_promociones): one row per country, version, month
-- (first day, 00:00) and promotion (pro_id), with the version's attributes, its list price and
-- registrations (mat) that month, and per promotion type the amount per car; each type X has its
-- brand, dealer and taxes parts X_b + X_d + X_t = X. Mystery shopping rows carry msdsc/msbest only.
------------------------------------------------------------------------------------------------
CREATE TABLE vista_promociones (
  pais text NOT NULL, id int NOT NULL, fecha timestamp NOT NULL, pro_id int, canal text, publi int,
  segmento text, marca text, modelo text, version text, modelyear int, bodytype text, plazas int,
  fuel text, co2 int, traccion text, cambio text, cv int, cc int, nptas int, num_velocidades int,
  acabados text, precio numeric(12,2), mat float8);  -- float8: AVG(mat) and the weighted sums are doubles, not long decimals
DO $$
DECLARE t text;
BEGIN
  FOREACH t IN ARRAY string_to_array('afsal bonus demo dsc extra finan govmt ins leas marfix marvar msbest msdsc offer price rgall scrap stock test tradn', ' ') LOOP
    EXECUTE format('ALTER TABLE vista_promociones ADD COLUMN %1$I numeric(12,2), ADD COLUMN %2$I numeric(12,2), ADD COLUMN %3$I numeric(12,2), ADD COLUMN %4$I numeric(12,2)',
                   t, t || '_b', t || '_d', t || '_t');
  END LOOP;
END $$;
CREATE INDEX ON vista_promociones (pais, fecha);

------------------------------------------------------------------------------------------------
-- Baskets: a basket (baskets_def) of a country, brand and model holds competitor models
-- (baskets_mod): id = 0 rows name whole models with quoted lists (marca "'SEAT'", modelo "'IBIZA'"),
-- id <> 0 rows one version with all its attributes. baskets_tra holds the CC/CV/CO2/PRICE ranges
-- (cod_pais 'XX', id_basket 0: the default ranges); baskets_valor_anual the annual value per
-- country and short basket name (the text in brackets of baskets_def.basket).
------------------------------------------------------------------------------------------------
CREATE TABLE baskets_def (cod_pais text, id_basket int PRIMARY KEY, marca text, modelo text, basket text);
CREATE TABLE baskets_mod (
  cod_pais text, id_basket int, id int, marca text, modelo text, version text, modelyear text,
  bodytype text, plazas text, fuel text, co2 text, traccion text, cambio text, cv text, kw text,
  cc text, nptas text, num_velocidades text, acabados text, precio text);
CREATE TABLE baskets_tra (cod_pais text, id_basket int, tipo text, id text, desde numeric(12,2), hasta numeric(12,2));
CREATE TABLE baskets_valor_anual (cod_pais text, basket text, valor float8);
CREATE VIEW vista_baskets AS
  SELECT d.cod_pais AS cod_pais_basket, d.id_basket AS id_basket_basket, d.id_basket,
         d.marca AS marca_basket, d.modelo AS modelo_basket, d.basket,
         m.id, m.marca, m.modelo, m.version, m.modelyear, m.bodytype, m.plazas, m.fuel, m.co2,
         m.traccion, m.cambio, m.cv, m.cc, m.nptas, m.num_velocidades, m.acabados
  FROM baskets_def d JOIN baskets_mod m ON m.cod_pais = d.cod_pais AND m.id_basket = d.id_basket;

------------------------------------------------------------------------------------------------
-- autodeal.dbo.facturas (invoices; only GenerarCubosDev.PruebasAutoDeal reads it)
------------------------------------------------------------------------------------------------
CREATE TABLE facturas (
  pais text, id_producto int, fecha_factura timestamp, fecha_pedido timestamp,
  pvp_final_euro numeric(12,2), descuento_total_euro numeric(12,2), total_equip_euro numeric(12,2),
  factura_completa int);
