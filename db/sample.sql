-- Sample data for the example (load after schema.sql: bash db/start.sh --sample). It can be
-- loaded again: shared rows are REPLACEd, the sample's own patient and visit rows are deleted
-- first. Site 01, May 2024, point value 100 won:
--   chart 000001  outpatient visit 20240513 (first-visit consultation, a drug, an injection) and
--                 Oriental-medicine visit 20240515 (consultation and a herbal prescription);
--   chart 000002  inpatient stay 20240514 to 20240517.

-- ---------------------------------------------------------------- site 01 and its settings
USE cs2002;

-- kibonRead's slots (jk rows ZZZ91001..ZZZ91999, slot = last three digits): 003 outpatient and
-- 008 inpatient patient share in percent, 114 won per point; 024, 061 and 142 are the prices in
-- points of fees the calculation adds itself (injection fee, inpatient dispensing fee, outpatient
-- dispensing fee for 3 days of drugs).
REPLACE INTO jk (jk_code, jk_ymd, jk_bodanga, jk_ildanga, jk_jbdanga, jk_kormyung, jk_bogasan) VALUES
  ('ZZZ91003', '20240101', 30, 30, 30, 'outpatient patient share %', '1'),
  ('ZZZ91008', '20240101', 20, 20, 20, 'inpatient patient share %', '1'),
  ('ZZZ91114', '20240101', 100, 100, 100, 'won per point', '1'),
  ('ZZZ91024', '20240101', 15, 15, 15, 'injection fee (IM)', '1'),
  ('ZZZ91061', '20240101', 10, 10, 10, 'inpatient dispensing fee', '1'),
  ('ZZZ91142', '20240101', 20, 20, 20, 'dispensing fee, 3 days', '1');
-- Oriental medicine reads its own slots from hjk
REPLACE INTO hjk (jk_code, jk_ymd, jk_bodanga, jk_ildanga, jk_jbdanga, jk_kormyung, jk_bogasan) VALUES
  ('ZZZ91003', '20240101', 30, 30, 30, 'outpatient patient share %', '1'),
  ('ZZZ91114', '20240101', 100, 100, 100, 'won per point', '1');

-- the doctor of site 01
REPLACE INTO doctor (doctor_code, doctor_ymd, doctor_dockind, doctor_docmeonheo, doctor_jinryogye, doctor_kwamok, doctor_myung, doctor_saup) VALUES
  ('01', '20000101', '1', '12345', '1', '01', 'Doctor Kim', '01');

-- ---------------------------------------------------------------- fee codes and prices
-- ys_hmcode = claim item (01 consultation, 03 medication, 04 injection) and sub-item, whose first
-- digit is the column of the day's grid; ys_yakgu 1 = procedure priced in points, 3 = drug in won.
REPLACE INTO ys (ys_code, ys_hmcode, ys_yakgu) VALUES
  ('AA154', '0110', '1'),
  ('DRUG01', '0310', '3'),
  ('INJ01', '0410', '3'),
  ('AB4A6', '0210', '1'),
  ('ZZZ91024', '0420', '1'),
  ('ZZZ91061', '0320', '1'),
  ('ZZZ91142', '0320', '1');
REPLACE INTO jk (jk_code, jk_ymd, jk_ycode, jk_kormyung, jk_bodanga, jk_ildanga, jk_bogu, jk_bogasan) VALUES
  ('AA154', '20240101', 'AA154', 'first-visit consultation', 150, 150, '', '1'),
  ('AB4A6', '20240101', 'AB4A6', 'ward fee (clinic)', 300, 300, '', '1'),
  ('DRUG01', '20240101', '641100010', 'sample tablet', 50, 50, '', '1'),
  ('INJ01', '20240101', '641100020', 'sample injection', 1000, 1000, '', '1');

-- Oriental-medicine codes (hys, hjk): consultation, a herbal preparation priced from its
-- prescription, and the herbal dispensing fee the calculation adds; the preparation's price cap
-- (herbspres)
REPLACE INTO hys (ys_code, ys_hmcode, ys_yakgu) VALUES
  ('10100', '0110', '1'),
  ('HERB01', '0311', '3'),
  ('90411', '0320', '1');
REPLACE INTO hjk (jk_code, jk_ymd, jk_ycode, jk_kormyung, jk_bodanga, jk_ildanga, jk_bogu, jk_bogasan) VALUES
  ('10100', '20240101', '10100', 'first-visit consultation (Oriental)', 120, 120, '', '1'),
  ('HERB01', '20240101', 'HERB01', 'herbal preparation', 0, 0, '', '1'),
  ('90411', '20240101', '90411', 'herbal dispensing fee', 50, 50, '', '1');
REPLACE INTO herbspres (pres_code, pres_ymd, pres_danga) VALUES ('HERB01', '20240101', 20000);

-- diagnosis codes (sk Western, hsk Oriental medicine)
REPLACE INTO sk (sk_code, sk_ymd, sk_kormyung, sk_engmyung) VALUES
  ('J00', '20000101', 'acute nasopharyngitis', 'acute nasopharyngitis'),
  ('J18.9', '20000101', 'pneumonia, unspecified', 'pneumonia, unspecified');
REPLACE INTO hsk (sk_code, sk_ymd, sk_kormyung, sk_engmyung) VALUES
  ('M54.5', '20000101', 'low back pain', 'low back pain');

-- ---------------------------------------------------------------- patients (and what earlier example runs wrote for them)
DELETE FROM review.rvinlist WHERE ril_chart IN ('000001', '000002');
DELETE FROM review.rvlist WHERE rl_chart IN ('000001', '000002');
DELETE FROM review.rvdis WHERE rd_chart IN ('000001', '000002');
DELETE FROM review.rvref WHERE rr_chart IN ('000001', '000002');
DELETE FROM review.rvtr2024 WHERE rt_chart IN ('000001', '000002');
DELETE FROM review.rvpr2024 WHERE rp_chart IN ('000001', '000002');
DELETE FROM wj WHERE wj_chart IN ('000001', '000002');
DELETE FROM bh WHERE bh_chart IN ('000001', '000002');
DELETE FROM it WHERE it_chart IN ('000001', '000002');
DELETE FROM ich WHERE ch_chart IN ('000001', '000002');
INSERT INTO wj (wj_chart, wj_suname, wj_jumin, wj_sex, wj_birthday, wj_fymd) VALUES
  ('000001', 'Hong Gildong', '8001011234560', 'M', '19800101', '20240513'),
  ('000002', 'Kim Younghee', '8505052345674', 'F', '19850505', '20240514');
INSERT INTO bh (bh_chart, bh_chymd, bh_yuhyung, bh_piboname, bh_jungno, bh_kwange) VALUES
  ('000001', '20240101', '04', 'Hong Gildong', '12345678901', '1'),
  ('000002', '20240101', '04', 'Kim Younghee', '12345678902', '1');

-- the admission of 000002 (ids fixed, the subject names them: itAuto=2000002 chAuto=2000002)
INSERT INTO it (it_auto, it_saup, it_chart, it_suname, it_ibymd, it_fymd, it_teymd, it_jinchal, it_chojae) VALUES
  (2000002, '01', '000002', 'Kim Younghee', '20240514', '20240514', '20240517', '01', '1');
INSERT INTO ich (ch_auto, ch_itauto, ch_saup, ch_chart, ch_ibymd, ch_startymd, ch_endymd, ch_yuhyung, ch_kwamok) VALUES
  (2000002, 2000002, '01', '000002', '20240514', '20240514', '20240517', '04', '01');

-- ---------------------------------------------------------------- visits (site 01, May 2024)
CREATE TABLE IF NOT EXISTS jinryo01.jr202405 LIKE layout.jinryo_jr;
CREATE TABLE IF NOT EXISTS jinryo01.jy202405 LIKE layout.jinryo_jy;
CREATE TABLE IF NOT EXISTS jinryo01.js202405 LIKE layout.jinryo_js;
CREATE TABLE IF NOT EXISTS hjinryo01.jr202405 LIKE layout.hjinryo_jr;
CREATE TABLE IF NOT EXISTS hjinryo01.jy202405 LIKE layout.hjinryo_jy;
CREATE TABLE IF NOT EXISTS hjinryo01.js202405 LIKE layout.hjinryo_js;
DELETE FROM jinryo01.jr202405 WHERE jr_chart IN ('000001', '000002');
DELETE FROM jinryo01.jy202405 WHERE jy_chart IN ('000001', '000002');
DELETE FROM jinryo01.js202405 WHERE js_chart IN ('000001', '000002');
DELETE FROM hjinryo01.js202405 WHERE js_chart IN ('000001', '000002');
DELETE FROM hjinryo01.herbsrxl WHERE rxl_rxauto IN (SELECT rx_auto FROM hjinryo01.herbsrx WHERE rx_jyauto IN (SELECT jy_auto FROM hjinryo01.jy202405 WHERE jy_chart IN ('000001', '000002')));
DELETE FROM hjinryo01.herbsrx WHERE rx_jyauto IN (SELECT jy_auto FROM hjinryo01.jy202405 WHERE jy_chart IN ('000001', '000002'));
DELETE FROM hjinryo01.jr202405 WHERE jr_chart IN ('000001', '000002');
DELETE FROM hjinryo01.jy202405 WHERE jy_chart IN ('000001', '000002');

-- outpatient visit: first visit (chojae 1), a drug 1 tablet 3 times a day for 3 days and one
-- injection, both dispensed in the clinic (jy_wecode set; without it a drug is prescribed out)
INSERT INTO jinryo01.jr202405 (jr_saup, jr_weibgu, jr_chart, jr_yuhyung, jr_ymd, jr_jinchal, jr_kwamok, jr_chojae, jr_suname) VALUES
  ('01', '2', '000001', '04', '20240513', '01', '01', '1', 'Hong Gildong');
SET @jr = LAST_INSERT_ID();
INSERT INTO jinryo01.jy202405 (jy_saup, jy_weibgu, jy_chart, jy_yuhyung, jy_ymd, jy_jinchal, jy_jrauto, jy_dup, jy_yscode, jy_ilto, jy_haesu, jy_chongto, jy_wecode) VALUES
  ('01', '2', '000001', '04', '20240513', '01', @jr, 1, 'DRUG01', 3, 3, 3, '1'),
  ('01', '2', '000001', '04', '20240513', '01', @jr, 2, 'INJ01', 1, 1, 1, '1');
INSERT INTO jinryo01.js202405 (js_saup, js_weibgu, js_chart, js_yuhyung, js_ymd, js_symd, js_jinchal, js_kwamok, js_jrauto, js_dup, js_skcode) VALUES
  ('01', '2', '000001', '04', '20240513', '20240513', '01', '01', @jr, 1, 'J00');

-- inpatient stay: one visit row for each day charged (the discharge day 20240517 has none), a
-- drug on the first day
INSERT INTO jinryo01.jr202405 (jr_saup, jr_weibgu, jr_chart, jr_yuhyung, jr_ymd, jr_jinchal, jr_kwamok, jr_chojae, jr_suname) VALUES
  ('01', '1', '000002', '04', '20240514', '01', '01', '1', 'Kim Younghee');
SET @jr = LAST_INSERT_ID();
INSERT INTO jinryo01.jr202405 (jr_saup, jr_weibgu, jr_chart, jr_yuhyung, jr_ymd, jr_jinchal, jr_kwamok, jr_chojae, jr_suname) VALUES
  ('01', '1', '000002', '04', '20240515', '01', '01', '2', 'Kim Younghee'),
  ('01', '1', '000002', '04', '20240516', '01', '01', '2', 'Kim Younghee');
INSERT INTO jinryo01.jy202405 (jy_saup, jy_weibgu, jy_chart, jy_yuhyung, jy_ymd, jy_jinchal, jy_jrauto, jy_dup, jy_yscode, jy_ilto, jy_haesu, jy_chongto, jy_wecode) VALUES
  ('01', '1', '000002', '04', '20240514', '01', @jr, 1, 'DRUG01', 3, 3, 1, '1');
INSERT INTO jinryo01.js202405 (js_saup, js_weibgu, js_chart, js_yuhyung, js_ymd, js_symd, js_jinchal, js_kwamok, js_jrauto, js_dup, js_skcode) VALUES
  ('01', '1', '000002', '04', '20240514', '20240514', '01', '01', @jr, 1, 'J18.9');

-- Oriental-medicine visit of 000001: first visit, a herbal preparation for 10 days (jr_herbs 1 =
-- herbs programme) with its prescription of two ingredients; Oriental order rows carry their own
-- name and claim item (jy_myung, jy_hcode, jy_mcode)
INSERT INTO hjinryo01.jr202405 (jr_saup, jr_weibgu, jr_chart, jr_yuhyung, jr_ymd, jr_jinchal, jr_kwamok, jr_chojae, jr_suname, jr_herbs) VALUES
  ('01', '2', '000001', '04', '20240515', '01', '80', '1', 'Hong Gildong', '1');
SET @jr = LAST_INSERT_ID();
INSERT INTO hjinryo01.jy202405 (jy_saup, jy_weibgu, jy_chart, jy_yuhyung, jy_ymd, jy_jinchal, jy_jrauto, jy_dup, jy_yscode, jy_myung, jy_hcode, jy_mcode, jy_ilto, jy_haesu, jy_chongto, jy_wecode) VALUES
  ('01', '2', '000001', '04', '20240515', '01', @jr, 1, 'HERB01', 'herbal preparation', '03', '11', 1, 1, 10, '1');
INSERT INTO hjinryo01.herbsrx (rx_ymd, rx_jyauto, rx_code, rx_gubun, rx_chongto) VALUES
  ('20240515', LAST_INSERT_ID(), 'HERB01', '01', 10);
SET @rx = LAST_INSERT_ID();
INSERT INTO hjinryo01.herbsrxl (rxl_rxauto, rxl_amount, rxl_danga) VALUES (@rx, 5, 100), (@rx, 5, 60);
INSERT INTO hjinryo01.js202405 (js_saup, js_weibgu, js_chart, js_yuhyung, js_ymd, js_symd, js_jinchal, js_kwamok, js_jrauto, js_dup, js_skcode) VALUES
  ('01', '2', '000001', '04', '20240515', '20240515', '01', '80', @jr, 1, 'M54.5');
