-- Sample data for the stand-in database (see schema.sql): 4 countries (ES, GB, FR, CR), 3 segments,
-- 7 brands, 14 versions, 14 months of promotions (Oct 2025 - Nov 2026) with every promotion type,
-- targets, channels, currency rates, mystery shopping, baskets and the users USRDEMO and USRSEAT.
-- Generated rows use fixed formulas, so every load gives the same figures.

-- Promotion types (Configuracion) and other settings
INSERT INTO configuracion (conf_tipo_dato, conf_codigo, conf_descripcion, conf_orden)
SELECT 'Tipo_Promocion', c, d, o FROM unnest(
  ARRAY['DSC','STOCK','TRADN','SCRAP','GOVMT','FINAN','LEAS','EXTRA','OFFER','PRICE','AFSAL','INS','RGALL','BONUS','DEMO','TEST','MARFIX','MARVAR','MSDSC','MSBEST','NOPRO'],
  ARRAY['Cash discount','Stock discount','Trade-in bonus','Scrappage bonus','Government incentive','Financing','Leasing','Extra equipment','Special offer','Price reduction','After sales','Insurance','Registration allowance','Dealer bonus','Demo cars','Test drive','Fixed margin','Variable margin','Mystery shopping discount','Mystery shopping best offer','No promotion'])
  WITH ORDINALITY AS x(c, d, o);

INSERT INTO paises VALUES ('ES','Spain','España'), ('GB','United Kingdom','Reino Unido'),
  ('FR','France','Francia'), ('CR','Costa Rica','Costa Rica');
INSERT INTO segmentosolap VALUES ('B-SEG','Small cars'), ('C-SEG','Compact cars'), ('SUV','Sport utility vehicles');
INSERT INTO conf_paismarcasfavoritas VALUES ('CR','"JALBEREX","FORD","VOLKSWAGEN"'),
  ('ES','"SEAT","VOLKSWAGEN","SKODA","FORD"'), ('FR','"SKODA","FORD","SEAT"'),
  ('GB','"FORD","VOLKSWAGEN","SEAT","AUDI","BMW"');

-- Versions: one catalogue, offered in some countries (id = country base + n)
CREATE TEMP TABLE cat (n int, marca text, modelo text, segmento text, version text, modelyear int,
  bodytype text, plazas int, fuel text, traccion text, cambio text, nptas int, num_velocidades int,
  acabados text, precio numeric, co2 int, cc int, cv int, market text);
INSERT INTO cat VALUES
 (1,'SEAT','IBIZA','B-SEG','IBIZA 1.0 TSI 95CV Style',2025,'Hatchback',5,'Petrol','FWD','Manual',5,5,'Style',18500,120,999,95,'Ibiza'),
 (2,'SEAT','IBIZA','B-SEG','IBIZA 1.5 TSI 150CV FR DSG',2026,'Hatchback',5,'Petrol','FWD','Automatic',5,7,'FR',24500,135,1498,150,'Ibiza'),
 (3,'SEAT','LEON','C-SEG','LEON 2.0 TDI 115CV Style',2025,'Hatchback',5,'Diesel','FWD','Manual',5,6,'Style',26900,110,1968,115,'León'),
 (4,'SEAT','ARONA','SUV','ARONA 1.0 TGI 90CV Reference',2025,'SUV',5,'Gas','FWD','Manual',5,6,'Reference',21900,115,999,90,'Arona'),
 (5,'VOLKSWAGEN','POLO','B-SEG','POLO 1.0 TSI 95CV Life',2025,'Hatchback',5,'Petrol','FWD','Manual',5,5,'Life',19900,125,999,95,'Polo'),
 (6,'VOLKSWAGEN','GOLF','C-SEG','GOLF 1.5 eTSI 150CV Style DSG',2026,'Hatchback',5,'Hybrid','FWD','Automatic',5,7,'Style',33900,128,1498,150,'Golf'),
 (7,'VOLKSWAGEN','GOLF','C-SEG','GOLF Variant 2.0 TDI 150CV 4Motion',2025,'Estate',5,'Diesel','AWD','Automatic',5,7,'Life',36500,145,1968,150,'Golf'),
 (8,'SKODA','FABIA','B-SEG','FABIA 1.0 TSI 95CV Ambition',2025,'Hatchback',5,'Petrol','FWD','Manual',5,5,'Ambition',18200,118,999,95,'Fabia'),
 (9,'SKODA','OCTAVIA','C-SEG','OCTAVIA 2.0 TDI 150CV Style',2026,'Sedan',5,'Diesel','FWD','Automatic',5,7,'Style',32500,122,1968,150,'Octavia'),
 (10,'FORD','FIESTA','B-SEG','FIESTA 1.0 EcoBoost 100CV Titanium',2025,'Hatchback',5,'Petrol','FWD','Manual',3,6,'Titanium',19500,115,999,100,'Fiesta'),
 (11,'FORD','FOCUS','C-SEG','FOCUS 1.5 EcoBlue 120CV ST-Line',2025,'Hatchback',5,'Diesel','FWD','Manual',5,6,'ST-Line',27500,112,1499,120,'Focus'),
 (12,'AUDI','A3','C-SEG','A3 Sportback 35 TFSI S tronic',2026,'Hatchback',5,'Petrol','FWD','Automatic',5,7,'Advanced',34900,130,1498,150,'A3 Sportback'),
 (13,'BMW','SERIE 1','C-SEG','118i 136CV M Sport',2025,'Hatchback',5,'Petrol','RWD','Automatic',5,7,'M Sport',35500,133,1499,136,'1 Series'),
 (14,'JALBEREX','KORAL','SUV','KORAL 2.0 180CV 4WD',2025,'SUV',7,'Petrol','AWD','Automatic',5,8,'Premium',38000,175,1998,180,'Koral');
CREATE TEMP TABLE offer (pais text, base int, factor numeric, ns int[]);
INSERT INTO offer VALUES ('ES',100,1.00,'{1,2,3,4,5,6,7,8,9,10,11,12,13}'), ('GB',200,1.05,'{1,2,3,5,6,8,10,11,12,13}'),
  ('FR',300,1.02,'{1,3,5,6,8,9,11,12}'), ('CR',400,1.15,'{1,3,6,11,14}');

INSERT INTO vista_producto_seg_id (pais, id, segmento, seg1, seg2, seg3, seg4, seg5, marca, modelo, version,
  modelyear, bodytype, plazas, fuel, traccion, cambio, nptas, num_velocidades, acabados, precio, co2, cc, cv,
  monitorizada_es, monitorizada_gb, monitorizada_fr, monitorizada_cr)
SELECT o.pais, o.base + c.n, c.segmento, c.segmento, CASE c.segmento WHEN 'B-SEG' THEN 'Small' WHEN 'C-SEG' THEN 'Medium' ELSE 'Large' END,
  c.bodytype, c.fuel, CASE WHEN c.precio < 25000 THEN 'Volume' ELSE 'Upper' END, c.marca, c.modelo, c.version,
  c.modelyear, c.bodytype, c.plazas, c.fuel, c.traccion, c.cambio, c.nptas, c.num_velocidades, c.acabados,
  round(c.precio * o.factor, -2), c.co2, c.cc, c.cv,
  (o.pais = 'ES')::int, (o.pais = 'GB')::int, (o.pais = 'FR')::int, (o.pais = 'CR')::int
FROM offer o JOIN cat c ON c.n = ANY (o.ns);
INSERT INTO conf_codmodels (make, model, market_name) SELECT DISTINCT marca, modelo, market FROM cat;

-- Promotions: one advertised-or-not row per version and month (pro_id id*100+2m), a below-the-line
-- fleet row on some months (id*100+2m+1), and mystery shopping rows in ES and GB (id*100+50+m).
CREATE TEMP TABLE mes AS SELECT m, ('2025-10-01'::timestamp + m * interval '1 month') AS fecha FROM generate_series(0, 13) m;
INSERT INTO vista_promociones (pais, id, fecha, pro_id, canal, publi, segmento, marca, modelo, version, modelyear,
  bodytype, plazas, fuel, co2, traccion, cambio, cv, cc, nptas, num_velocidades, acabados, precio, mat)
SELECT p.pais, p.id, mes.fecha, r.pro_id, r.canal, r.publi, p.segmento, p.marca, p.modelo, p.version, p.modelyear,
  p.bodytype, p.plazas, p.fuel, p.co2, p.traccion, p.cambio, p.cv, p.cc, p.nptas, p.num_velocidades, p.acabados,
  p.precio, 10 + (p.id * 7 + mes.m * 3) % 40 + CASE WHEN p.marca = 'SEAT' THEN 15 ELSE 0 END
FROM vista_producto_seg_id p CROSS JOIN mes
CROSS JOIN LATERAL (VALUES
  (p.id * 100 + 2 * mes.m, CASE WHEN (p.id + mes.m) % 4 = 0 THEN 'Online' ELSE 'Retail' END, CASE WHEN (p.id + mes.m) % 3 = 0 THEN 0 ELSE 1 END, true),
  (p.id * 100 + 2 * mes.m + 1, 'Fleet', 0, (p.id + mes.m) % 5 = 0),
  (p.id * 100 + 50 + mes.m, 'Retail', 1, p.pais IN ('ES','GB') AND (p.id + mes.m) % 4 = 1)) AS r(pro_id, canal, publi, keep)
WHERE r.keep;

-- Amount per car of each type: base amount scaled by the list price, on about a third of the rows.
DO $$
DECLARE t text; i int := 0; base int;
BEGIN
  FOREACH t IN ARRAY string_to_array('afsal bonus demo dsc extra finan govmt ins leas offer price rgall scrap stock test tradn marfix marvar', ' ') LOOP
    i := i + 1;
    base := (ARRAY[300,500,400,1200,800,900,1500,350,700,600,1000,450,1000,750,200,1100,400,250])[i];
    EXECUTE format('UPDATE vista_promociones SET %I = round(%s * precio / 20000, 0)
       WHERE pro_id %% 100 < 50 AND (id + pro_id / 2 %% 50 + pro_id %% 2 + %s) %% 3 = 0', t, base, i);
  END LOOP;
  UPDATE vista_promociones SET msdsc = round(1500 * precio / 20000, 0), msbest = round(1800 * precio / 20000, 0)
   WHERE pro_id % 100 >= 50;
  FOREACH t IN ARRAY string_to_array('afsal bonus demo dsc extra finan govmt ins leas marfix marvar msbest msdsc offer price rgall scrap stock test tradn', ' ') LOOP
    EXECUTE format('UPDATE vista_promociones SET %1$I_b = round(%1$I * 0.6, 2), %1$I_d = round(%1$I * 0.25, 2),
       %1$I_t = %1$I - round(%1$I * 0.6, 2) - round(%1$I * 0.25, 2)', t);
  END LOOP;
END $$;

INSERT INTO info_mysteryshopping (country, pro_id, date_plan, client_type)
SELECT pais, pro_id, fecha, CASE WHEN id % 2 = 0 THEN 'PRIVATE' ELSE 'FLEET' END
FROM vista_promociones WHERE msdsc IS NOT NULL;

-- Targets of the promotions (not of the mystery shopping rows)
INSERT INTO promociones_targets (cod_pais, fecha, pro_id, id_target, target)
SELECT v.pais, v.fecha, v.pro_id, t.id_target, (ARRAY['Private buyers','Fleets','Young drivers','Conquest'])[t.id_target]
FROM vista_promociones v
CROSS JOIN LATERAL (VALUES (1 + v.pro_id % 4), (CASE WHEN v.pro_id % 5 = 0 THEN 1 + (v.pro_id + 1) % 4 END)) AS t(id_target)
WHERE v.pro_id % 100 < 50 AND t.id_target IS NOT NULL;

-- Pounds per euro for GB
INSERT INTO info_cambio_moneda2 (pais, moneda, fecha, cambio_moneda)
SELECT 'GB', 'LIBRA', fecha, 0.84 + (m % 4) * 0.01 FROM mes;

-- Users
INSERT INTO usrusuarios VALUES
 ('USRDEMO','demo','VW GROUP','vista_promociones','vista_producto_seg_id','SEGMENTO','',true,true,'%',false,'DevExpress Style',true),
 ('USRSEAT','seat','SEAT','vista_promociones','vista_producto_seg_id','SEGMENTO','''SEAT'',''FORD''',false,false,'PRIVATE',true,'Office 2010 Black',false);
INSERT INTO usraccesspromos SELECT 'USRDEMO', conf_codigo FROM configuracion WHERE conf_tipo_dato = 'Tipo_Promocion';
INSERT INTO usraccesspromos SELECT 'USRSEAT', c FROM unnest('{DSC,STOCK,FINAN,LEAS,EXTRA,SCRAP,MSDSC,MSBEST}'::text[]) c;
INSERT INTO usrsegmentos VALUES ('USRDEMO','B-SEG',1), ('USRDEMO','C-SEG',2), ('USRDEMO','SUV',3),
  ('USRSEAT','B-SEG',1), ('USRSEAT','C-SEG',2);
INSERT INTO usrmercados VALUES ('USRDEMO','ES'), ('USRDEMO','GB'), ('USRDEMO','FR'), ('USRDEMO','CR'),
  ('USRSEAT','ES'), ('USRSEAT','GB');
INSERT INTO usrempresasbasketsusuarios VALUES ('USRDEMO','VW GROUP','SEAT'), ('USRDEMO','VW GROUP','VOLKSWAGEN'),
  ('USRDEMO','VW GROUP','SKODA'), ('USRSEAT','SEAT','SEAT');
INSERT INTO usropciones VALUES ('USRDEMO','demo','EXPORTNOMBRECOLUMNAS','YES'), ('USRDEMO','demo','EXPORTINFORMACIONCUBO','YES');
INSERT INTO usrconsultas VALUES
 ('USRDEMO','demo','Demo','Spain B-SEG registrations','2026','January','2026','June',false,
  '"DSC","FINAN"','"Spain"','"B-SEG"','"SEAT","VOLKSWAGEN"','','','','','','','','','','','','','','',
  '"Country"','"Year + Month"','','"Regist.","Total APB"','All',false,''),
 ('USRDEMO','demo','Demo','United Kingdom in pounds','2025','October','2026','November',true,
  '','"United Kingdom"','','','','','','','','','','','','','','','','',
  '"Segment"','"Year + Month"','','"Regist.","Total APB"','All',true,'');

-- Baskets (ids unique over countries)
INSERT INTO baskets_def VALUES
 ('ES',1,'SEAT','IBIZA','Small cars (B-SEG)'), ('ES',2,'SEAT','LEON','Compact cars (C-SEG)'),
 ('ES',3,'VOLKSWAGEN','GOLF','Compact cars (C-SEG)'), ('GB',4,'SEAT','IBIZA','Small cars (B-SEG)');
INSERT INTO baskets_mod (cod_pais, id_basket, id, marca, modelo) VALUES
 ('ES',1,0,'''SEAT''','''IBIZA'''), ('ES',1,0,'''VOLKSWAGEN''','''POLO'''), ('ES',1,0,'''SKODA''','''FABIA'''), ('ES',1,0,'''FORD''','''FIESTA'''),
 ('ES',2,0,'''SEAT''','''LEON'''), ('ES',2,0,'''SKODA''','''OCTAVIA'''), ('ES',2,0,'''FORD''','''FOCUS'''), ('ES',2,0,'''AUDI''','''A3'''),
 ('ES',3,0,'''VOLKSWAGEN''','''GOLF'''), ('ES',3,0,'''SEAT''','''LEON'''), ('ES',3,0,'''FORD''','''FOCUS'''), ('ES',3,0,'''BMW''','''SERIE 1'''),
 ('GB',4,0,'''SEAT''','''IBIZA'''), ('GB',4,0,'''VOLKSWAGEN''','''POLO'''), ('GB',4,0,'''FORD''','''FIESTA''');
-- one-version rows: the GOLF hybrid in basket 2, the FABIA in the GB basket
INSERT INTO baskets_mod
SELECT b.cod_pais, b.id_basket, p.id, p.marca, p.modelo, p.version, p.modelyear::text, p.bodytype, p.plazas::text,
  p.fuel, p.co2::text, p.traccion, p.cambio, p.cv::text, round(p.cv * 0.7355)::text, p.cc::text, p.nptas::text,
  p.num_velocidades::text, p.acabados, p.precio::text
FROM (VALUES ('ES',2,106), ('GB',4,208)) AS b(cod_pais, id_basket, id)
JOIN vista_producto_seg_id p ON p.pais = b.cod_pais AND p.id = b.id;
-- ranges: defaults (XX, 0) and the Spanish baskets' own price and CV ranges
INSERT INTO baskets_tra (cod_pais, id_basket, tipo, id, desde, hasta) VALUES
 ('XX',0,'CC','1. <1000 cc',0,999), ('XX',0,'CC','2. 1000-1599 cc',1000,1599), ('XX',0,'CC','3. >=1600 cc',1600,99999),
 ('XX',0,'CV','1. <100 CV',0,99), ('XX',0,'CV','2. 100-139 CV',100,139), ('XX',0,'CV','3. >=140 CV',140,9999),
 ('XX',0,'CO2','1. <120 g',0,119), ('XX',0,'CO2','2. 120-139 g',120,139), ('XX',0,'CO2','3. >=140 g',140,9999),
 ('XX',0,'PRICE','1. <20000',0,19999.99), ('XX',0,'PRICE','2. 20000-29999',20000,29999.99), ('XX',0,'PRICE','3. >=30000',30000,9999999),
 ('ES',1,'PRICE','1. <19000',0,18999.99), ('ES',1,'PRICE','2. 19000-22999',19000,22999.99), ('ES',1,'PRICE','3. >=23000',23000,9999999),
 ('ES',1,'CV','1. <100 CV',0,99), ('ES',1,'CV','2. >=100 CV',100,9999),
 ('ES',2,'PRICE','1. <30000',0,29999.99), ('ES',2,'PRICE','2. 30000-34999',30000,34999.99), ('ES',2,'PRICE','3. >=35000',35000,9999999),
 ('ES',2,'CV','1. <130 CV',0,129), ('ES',2,'CV','2. >=130 CV',130,9999);
INSERT INTO baskets_valor_anual VALUES ('ES','B-SEG',18000), ('ES','C-SEG',25000), ('GB','B-SEG',17500), ('GB','C-SEG',24000), ('FR','B-SEG',17800);

-- autodeal invoices for a few Spanish versions
INSERT INTO facturas
SELECT 'ES', p.id, mes.fecha + interval '9 days', mes.fecha + interval '2 days', p.precio - 900, 900, 350, 1
FROM vista_producto_seg_id p CROSS JOIN mes WHERE p.pais = 'ES' AND p.id IN (101, 103, 105) AND mes.m < 6;
