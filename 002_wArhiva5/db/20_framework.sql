DELIMITER $$
-- The form and data framework (002_wArhiva5/src): code-table lookups of TugaSifra, Kluc, frmMatic,
-- OpstTugaComboBox and OpstChkListBox; the configuration row (TekParam); the user's group and the
-- group's privileges per menu option (Korisnik, TekKorisnik.ImaDozvola; written by MaskPriv).

-- Code tables the lookups know: the program's name of the list (TugaSifra("OrgEd", ...)), the
-- table, its code column and its name column. A later screen adds its list here with one INSERT
-- (still to come with their tables: Banki, Operatori, Opstini, Programi, RabMesta, StrSprema,
-- Obrazovanie, StsRabMesto).
CREATE TABLE TabeliSifrarnik (Tabela varchar(30) PRIMARY KEY, ImeTabela varchar(64) NOT NULL,
  PoleSifra varchar(64) NOT NULL, PoleIme varchar(64) NOT NULL)$$
INSERT INTO TabeliSifrarnik VALUES ('ArhVidDokum', 'ArhVidDokum', 'Sif_VidDok', 'ImeVidDok'),
  ('ArhPodVidDok', 'ArhPodVidDok', 'Sif_PodVid', 'ImePodVid'), ('ArhSostDok', 'ArhSostDok', 'Sif_SostDok', 'ImeSostDok'),
  ('OrgEd', 'OrgEd', 'Sifra_Oe', 'ImeOE'), ('GrOrg', 'GrOrg', 'Sif_GrOrg', 'ImeGrOrg'),
  ('Komint', 'Komint', 'Sif_Komint', 'Ime_Komint'), ('Rabotnik', 'Rabotnik', 'Sifra_Rab', 'ImeRab'),
  ('TipDok', 'TipDok', 'Sifra_Dok', 'ImeDok'), ('TipNal', 'TipNal', 'Sifra_Nal', 'ImeNal'),
  ('Firmi', 'Firmi', 'Sifra_Firma', 'ImeFirma'), ('SYSUSERS', 'GrupiKor', 'Sifra_GrKor', 'ImeGrKor')$$

-- The FROM part and the code column of a known list; an unknown list is an error.
CREATE PROCEDURE arh_SifrarnikDaj(IN p_Tabela varchar(30), OUT p_Od varchar(200), OUT p_Sifra varchar(64), OUT p_Ime varchar(64))
BEGIN
  SELECT CONCAT(' FROM `', ImeTabela, '`'), CONCAT('`', PoleSifra, '`'), CONCAT('`', PoleIme, '`')
    INTO p_Od, p_Sifra, p_Ime FROM TabeliSifrarnik WHERE Tabela = p_Tabela;
  IF p_Od IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'Nepoznat sifrarnik', MYSQL_ERRNO = 50000;
  END IF;
END$$

-- Code and name by code; digits match a code that differs only in leading zeros ('1' finds '01').
CREATE PROCEDURE arh_SifraIme(IN p_Tabela varchar(30), IN p_Sifra varchar(30))
BEGIN
  DECLARE v_od, v_sif, v_ime varchar(200);
  CALL arh_SifrarnikDaj(p_Tabela, v_od, v_sif, v_ime);
  EXECUTE IMMEDIATE CONCAT('SELECT ', v_sif, ' AS Sifra, ', v_ime, ' AS Ime', v_od, ' WHERE ', v_sif, ' = ? OR (? REGEXP ''^[0-9]+$'' AND ',
    v_sif, ' REGEXP ''^[0-9]+$'' AND CAST(', v_sif, ' AS UNSIGNED) = CAST(? AS UNSIGNED)) LIMIT 1') USING p_Sifra, p_Sifra, p_Sifra;
END$$

-- The neighbouring code: P first, N previous, S next, K last (previous/next of an empty code: last/first).
CREATE PROCEDURE arh_SifraNavig(IN p_Tabela varchar(30), IN p_Sifra varchar(30), IN p_Nasoka char(1))
BEGIN
  DECLARE v_od, v_sif, v_ime varchar(200);
  DECLARE v_nazad int DEFAULT p_Nasoka IN ('N', 'K');
  CALL arh_SifrarnikDaj(p_Tabela, v_od, v_sif, v_ime);
  IF p_Nasoka IN ('P', 'K') OR IFNULL(p_Sifra, '') = '' THEN
    EXECUTE IMMEDIATE CONCAT('SELECT ', v_sif, ' AS Sifra', v_od, ' ORDER BY ', v_sif, IF(v_nazad, ' DESC', ''), ' LIMIT 1');
  ELSE
    EXECUTE IMMEDIATE CONCAT('SELECT ', v_sif, ' AS Sifra', v_od, ' WHERE ', v_sif, IF(v_nazad, ' < ?', ' > ?'),
      ' ORDER BY ', v_sif, IF(v_nazad, ' DESC', ''), ' LIMIT 1') USING p_Sifra;
  END IF;
END$$

-- The whole list, by code.
CREATE PROCEDURE arh_SifraLista(IN p_Tabela varchar(30))
BEGIN
  DECLARE v_od, v_sif, v_ime varchar(200);
  CALL arh_SifrarnikDaj(p_Tabela, v_od, v_sif, v_ime);
  EXECUTE IMMEDIATE CONCAT('SELECT ', v_sif, ' AS Sifra, ', v_ime, ' AS Ime', v_od, ' ORDER BY ', v_sif);
END$$

-- The configuration row (TekParam.Podigni): every column by name. Run as dynamic SQL: a plain
-- SELECT * in a procedure keeps the columns of its first run in the session, without those that
-- arh_Konfig adds later.
CREATE PROCEDURE arh_ZemiKonfig()
  EXECUTE IMMEDIATE 'SELECT * FROM Konfig LIMIT 1'$$

-- Privileges of a user group per menu option (MeniDef's action keys): Vleguvanje 'D' may enter,
-- 'N' may not. An option without a row takes MeniDef.PoDefaultDozvolenaOpcija.
CREATE TABLE Privilegii (Sifra_GrKor varchar(12), Moznost varchar(40), Vleguvanje char(1) NOT NULL DEFAULT 'D',
  PRIMARY KEY (Sifra_GrKor, Moznost))$$

CREATE PROCEDURE arh_ZemiGrupaKorisnik(IN p_Korisnik varchar(80))
  SELECT Sifra_GrKor FROM Korisnici WHERE Korisnik = p_Korisnik$$

CREATE PROCEDURE arh_ZemiPrivilegii(IN p_Sifra_GrKor varchar(12))
  SELECT Moznost, Vleguvanje FROM Privilegii WHERE Sifra_GrKor = p_Sifra_GrKor$$
