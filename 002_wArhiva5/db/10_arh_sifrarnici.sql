DELIMITER $$
-- Code tables (BazaArhVidDokum, BazaArhSostDokum, BazaArhPodVidDok, BazaArhDefPotpis), the
-- automatic archiving configuration (BazaKonfArhDokAvt, ObrPolniArhDokrVrski) and the numbers
-- allowed per user group (BazaKonfArhDozvBr, MaskArhDokumenti).

-- One row of the code table named by @Tabela (any case), by code.
CREATE PROCEDURE arh_PodigniMatic(IN p_Sifra varchar(20), IN p_Tabela varchar(30))
BEGIN
  CASE UPPER(TRIM(p_Tabela))
    WHEN 'ARHVIDDOKUM' THEN SELECT Sif_VidDok, ImeVidDok FROM ArhVidDokum WHERE Sif_VidDok = p_Sifra;
    WHEN 'ARHSOSTDOK' THEN SELECT Sif_SostDok, ImeSostDok FROM ArhSostDok WHERE Sif_SostDok = p_Sifra;
    WHEN 'ARHPODVIDDOK' THEN SELECT Sif_PodVid, ImePodVid, Sif_VidDok, Trajnost, Pec_PodBroevi, Naslov1,
      Naslov2, Naslov3 FROM ArhPodVidDok WHERE Sif_PodVid = p_Sifra;
    ELSE SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'Nepoznata tabela', MYSQL_ERRNO = 50000;
  END CASE;
END$$

CREATE PROCEDURE arh_BrisiMatic(IN p_Sifra varchar(20), IN p_Tabela varchar(30))
BEGIN
  CASE UPPER(TRIM(p_Tabela))
    WHEN 'ARHVIDDOKUM' THEN DELETE FROM ArhVidDokum WHERE Sif_VidDok = p_Sifra;
    WHEN 'ARHSOSTDOK' THEN DELETE FROM ArhSostDok WHERE Sif_SostDok = p_Sifra;
    WHEN 'ARHPODVIDDOK' THEN DELETE FROM ArhPodVidDok WHERE Sif_PodVid = p_Sifra;
    ELSE SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'Nepoznata tabela', MYSQL_ERRNO = 50000;
  END CASE;
END$$

CREATE PROCEDURE arh_ZacuvajArhVidDokum(IN p_Sif_VidDok varchar(2), IN p_ImeVidDok varchar(50))
  INSERT INTO ArhVidDokum (Sif_VidDok, ImeVidDok) VALUES (p_Sif_VidDok, p_ImeVidDok)$$
CREATE PROCEDURE arh_IzmeniArhVidDokum(IN p_Sif_VidDok varchar(2), IN p_ImeVidDok varchar(50))
  UPDATE ArhVidDokum SET ImeVidDok = p_ImeVidDok WHERE Sif_VidDok = p_Sif_VidDok$$

CREATE PROCEDURE arh_ZacuvajArhSostDok(IN p_Sif_SostDok smallint, IN p_ImeSostDok varchar(50))
  INSERT INTO ArhSostDok (Sif_SostDok, ImeSostDok) VALUES (p_Sif_SostDok, p_ImeSostDok)$$
CREATE PROCEDURE arh_IzmeniArhSostDok(IN p_Sif_SostDok smallint, IN p_ImeSostDok varchar(50))
  UPDATE ArhSostDok SET ImeSostDok = p_ImeSostDok WHERE Sif_SostDok = p_Sif_SostDok$$

CREATE PROCEDURE arh_ZacuvajPodVidDok(IN p_Sif_PodVid varchar(4), IN p_ImePodVid varchar(50),
  IN p_Sif_VidDok varchar(2), IN p_Trajnost int, IN p_Pec_PodBroevi varchar(1), IN p_Naslov1 varchar(60),
  IN p_Naslov2 varchar(60), IN p_Naslov3 varchar(60))
  INSERT INTO ArhPodVidDok (Sif_PodVid, ImePodVid, Sif_VidDok, Trajnost, Pec_PodBroevi, Naslov1, Naslov2, Naslov3)
  VALUES (p_Sif_PodVid, p_ImePodVid, p_Sif_VidDok, p_Trajnost, p_Pec_PodBroevi, p_Naslov1, p_Naslov2, p_Naslov3)$$
CREATE PROCEDURE arh_IzmeniPodVidDok(IN p_Sif_PodVid varchar(4), IN p_ImePodVid varchar(50),
  IN p_Sif_VidDok varchar(2), IN p_Trajnost int, IN p_Pec_PodBroevi varchar(1), IN p_Naslov1 varchar(60),
  IN p_Naslov2 varchar(60), IN p_Naslov3 varchar(60))
  UPDATE ArhPodVidDok SET ImePodVid = p_ImePodVid, Sif_VidDok = p_Sif_VidDok, Trajnost = p_Trajnost,
    Pec_PodBroevi = p_Pec_PodBroevi, Naslov1 = p_Naslov1, Naslov2 = p_Naslov2, Naslov3 = p_Naslov3
  WHERE Sif_PodVid = p_Sif_PodVid$$

-- Retention years of a sub-kind; returns 1 when the sub-kind (or its years) is missing.
CREATE PROCEDURE arh_ZemiTrajnostDok(IN p_Sif_PodVidDok varchar(4), OUT p_Trajnost int, OUT p_RETURN_VALUE int)
BEGIN
  SET p_Trajnost = (SELECT Trajnost FROM ArhPodVidDok WHERE Sif_PodVid = p_Sif_PodVidDok);
  SET p_RETURN_VALUE = IF(p_Trajnost IS NULL, 1, 0);
END$$

CREATE PROCEDURE arh_PodigniArhDefPotpis(IN p_Rbr_Potpis int, IN p_Sifra_Oe int)
  SELECT Sifra_Oe, Rbr_Potpis, Sifra_rab FROM ArhDefPotpis WHERE Sifra_Oe = p_Sifra_Oe AND Rbr_Potpis = p_Rbr_Potpis$$
CREATE PROCEDURE arh_ZacuvajArhDefPotpis(IN p_Rbr_Potpis int, IN p_Sifra_Oe int, IN p_Sifra_rab int)
  INSERT INTO ArhDefPotpis (Sifra_Oe, Rbr_Potpis, Sifra_rab) VALUES (p_Sifra_Oe, p_Rbr_Potpis, p_Sifra_rab)$$
CREATE PROCEDURE arh_IzmeniArhDefPotpis(IN p_Rbr_Potpis int, IN p_Sifra_Oe int, IN p_Sifra_rab int)
  UPDATE ArhDefPotpis SET Sifra_rab = p_Sifra_rab WHERE Sifra_Oe = p_Sifra_Oe AND Rbr_Potpis = p_Rbr_Potpis$$
CREATE PROCEDURE arh_BrisiArhDefPotpis(IN p_Rbr_Potpis int, IN p_Sifra_Oe int)
  DELETE FROM ArhDefPotpis WHERE Sifra_Oe = p_Sifra_Oe AND Rbr_Potpis = p_Rbr_Potpis$$

-- The mask sends the whole key (one row); the fill run sends only the filters whose boxes are
-- filled: @Sifra_Oe takes the rows of the unit's group and those without a group ('0').
CREATE PROCEDURE arh_PodigniKonfArh(IN p_Sifra_Dok int, IN p_Sif_GrOrg varchar(6), IN p_Sifra_Nal int,
  IN p_Arh_Broj int, IN p_Delov_God int, IN p_Sifra_Oe int)
  SELECT Sifra_Dok, Sif_GrOrg, Sifra_Nal, Delov_God, Arh_Broj, Sif_PodVid FROM KonfArhDokAvt
  WHERE (p_Sifra_Dok IS NULL OR Sifra_Dok = p_Sifra_Dok) AND (p_Sif_GrOrg IS NULL OR Sif_GrOrg = p_Sif_GrOrg)
    AND (p_Sifra_Nal IS NULL OR Sifra_Nal = p_Sifra_Nal) AND (p_Arh_Broj IS NULL OR Arh_Broj = p_Arh_Broj)
    AND (p_Delov_God IS NULL OR Delov_God = p_Delov_God)
    AND (p_Sifra_Oe IS NULL OR Sif_GrOrg = '0' OR Sif_GrOrg = (SELECT Sif_GrOrg FROM OrgEd WHERE Sifra_Oe = p_Sifra_Oe))
  ORDER BY Sifra_Dok, Sif_GrOrg, Sifra_Nal, Delov_God, Arh_Broj$$
CREATE PROCEDURE arh_ZacuvajKonfArh(IN p_Sifra_Dok int, IN p_Sif_GrOrg varchar(6), IN p_Sifra_Nal int,
  IN p_Arh_Broj int, IN p_Delov_God int, IN p_Sif_podVid varchar(4))
  INSERT INTO KonfArhDokAvt (Sifra_Dok, Sif_GrOrg, Sifra_Nal, Arh_Broj, Delov_God, Sif_PodVid)
  VALUES (p_Sifra_Dok, p_Sif_GrOrg, p_Sifra_Nal, p_Arh_Broj, p_Delov_God, p_Sif_podVid)$$
CREATE PROCEDURE arh_IzmeniKonfArh(IN p_Sifra_Dok int, IN p_Sif_GrOrg varchar(6), IN p_Sifra_Nal int,
  IN p_Arh_Broj int, IN p_Delov_God int, IN p_Sif_podVid varchar(4))
  UPDATE KonfArhDokAvt SET Sif_PodVid = p_Sif_podVid WHERE Sifra_Dok = p_Sifra_Dok AND Sif_GrOrg = p_Sif_GrOrg
    AND Sifra_Nal = p_Sifra_Nal AND Arh_Broj = p_Arh_Broj AND Delov_God = p_Delov_God$$
CREATE PROCEDURE arh_BrisiKonfArh(IN p_Sifra_Dok int, IN p_Sif_GrOrg varchar(6), IN p_Sifra_Nal int,
  IN p_Arh_Broj int, IN p_Delov_God int)
  DELETE FROM KonfArhDokAvt WHERE Sifra_Dok = p_Sifra_Dok AND Sif_GrOrg = p_Sif_GrOrg
    AND Sifra_Nal = p_Sifra_Nal AND Arh_Broj = p_Arh_Broj AND Delov_God = p_Delov_God$$

CREATE PROCEDURE arh_PodigniKonfArhDozvBr(IN p_Sifra_GrKor varchar(12), IN p_Sifra_Oe smallint)
  SELECT Sifra_GrKor, Sifra_Oe, Delov_God, Arh_Broj, Sifraoper FROM KonfArhDozvBr
  WHERE Sifra_GrKor = p_Sifra_GrKor AND Sifra_Oe = p_Sifra_Oe$$
CREATE PROCEDURE arh_ZacuvajKonfArhDozvBr(IN p_Sifra_GrKor varchar(12), IN p_Sifra_Oe smallint,
  IN p_Delov_God varchar(4), IN p_Arh_Broj varchar(10), IN p_Sifraoper varchar(10))
  INSERT INTO KonfArhDozvBr (Sifra_GrKor, Sifra_Oe, Delov_God, Arh_Broj, Sifraoper)
  VALUES (p_Sifra_GrKor, p_Sifra_Oe, p_Delov_God, p_Arh_Broj, p_Sifraoper)$$
CREATE PROCEDURE arh_IzmeniKonfArhDozvBr(IN p_Sifra_GrKor varchar(12), IN p_Sifra_Oe smallint,
  IN p_Delov_God varchar(4), IN p_Arh_Broj varchar(10), IN p_Sifraoper varchar(10))
  UPDATE KonfArhDozvBr SET Delov_God = p_Delov_God, Arh_Broj = p_Arh_Broj, Sifraoper = p_Sifraoper
  WHERE Sifra_GrKor = p_Sifra_GrKor AND Sifra_Oe = p_Sifra_Oe$$
CREATE PROCEDURE arh_BrisiKonfArhDozvBr(IN p_Sifra_GrKor varchar(12), IN p_Sifra_Oe smallint)
  DELETE FROM KonfArhDozvBr WHERE Sifra_GrKor = p_Sifra_GrKor AND Sifra_Oe = p_Sifra_Oe$$

-- The (year, number) pairs the user group may use on the archive document form.
CREATE PROCEDURE arh_ZemiPrivilOrgDok(IN p_Sifra_GrKor varchar(12))
  SELECT Delov_God, Arh_Broj FROM KonfArhDozvBr WHERE Sifra_GrKor = p_Sifra_GrKor ORDER BY Delov_God, Sifra_Oe$$
