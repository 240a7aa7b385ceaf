DELIMITER $$
-- Archive documents (BazaArhDokumenti, ObrPolniArhDokrVrski, UnvPreglarhBroj, MaskArhDokumenti):
-- the record, its picture, its attached files, its links to accounting documents, the next
-- numbers and the lists to pick from. Key: @Delov_God, @Arh_Broj, @PodBroevi.

CREATE PROCEDURE arh_PodigniArhDokumenti(IN p_Delov_God int, IN p_Arh_Broj int, IN p_PodBroevi int)
  SELECT Delov_God, Arh_Broj, PodBroevi, Predmet, Datum_Dok, Sifra_Kup, Ime_Lice, BrojDok, Sifra_Oe,
    Datum_Arh, Sif_PodVid, Br_Lista_Dok, Iznos_Dok, Sif_SostDok, Traen_Dok, PatekaDok, Vaznost_Dok
  FROM Arh_Dokumenti WHERE Delov_God = p_Delov_God AND Arh_Broj = p_Arh_Broj AND PodBroevi = p_PodBroevi$$

CREATE PROCEDURE arh_ZacuvajArhDokumenti(IN p_Delov_God int, IN p_Arh_Broj int, IN p_PodBroevi int,
  IN p_Predmet varchar(200), IN p_Datum_Dok datetime, IN p_Sifra_Kup int, IN p_Ime_Lice varchar(100),
  IN p_BrojDok varchar(30), IN p_Sifra_Oe int, IN p_Datum_Arh datetime, IN p_Sif_PodVid varchar(4),
  IN p_Br_Lista_Dok int, IN p_Iznos_Dok decimal(18,2), IN p_Sif_SostDok int, IN p_Traen_Dok varchar(1),
  IN p_PatekaDok varchar(255), IN p_Vaznost_Dok datetime)
  INSERT INTO Arh_Dokumenti (Delov_God, Arh_Broj, PodBroevi, Predmet, Datum_Dok, Sifra_Kup, Ime_Lice, BrojDok,
    Sifra_Oe, Datum_Arh, Sif_PodVid, Br_Lista_Dok, Iznos_Dok, Sif_SostDok, Traen_Dok, PatekaDok, Vaznost_Dok)
  VALUES (p_Delov_God, p_Arh_Broj, p_PodBroevi, p_Predmet, p_Datum_Dok, p_Sifra_Kup, p_Ime_Lice, p_BrojDok,
    p_Sifra_Oe, p_Datum_Arh, p_Sif_PodVid, p_Br_Lista_Dok, p_Iznos_Dok, p_Sif_SostDok, p_Traen_Dok,
    p_PatekaDok, p_Vaznost_Dok)$$

CREATE PROCEDURE arh_IzmeniArhDokumenti(IN p_Delov_God int, IN p_Arh_Broj int, IN p_PodBroevi int,
  IN p_Predmet varchar(200), IN p_Datum_Dok datetime, IN p_Sifra_Kup int, IN p_Ime_Lice varchar(100),
  IN p_BrojDok varchar(30), IN p_Sifra_Oe int, IN p_Datum_Arh datetime, IN p_Sif_PodVid varchar(4),
  IN p_Br_Lista_Dok int, IN p_Iznos_Dok decimal(18,2), IN p_Sif_SostDok int, IN p_Traen_Dok varchar(1),
  IN p_PatekaDok varchar(255), IN p_Vaznost_Dok datetime)
  UPDATE Arh_Dokumenti SET Predmet = p_Predmet, Datum_Dok = p_Datum_Dok, Sifra_Kup = p_Sifra_Kup,
    Ime_Lice = p_Ime_Lice, BrojDok = p_BrojDok, Sifra_Oe = p_Sifra_Oe, Datum_Arh = p_Datum_Arh,
    Sif_PodVid = p_Sif_PodVid, Br_Lista_Dok = p_Br_Lista_Dok, Iznos_Dok = p_Iznos_Dok,
    Sif_SostDok = p_Sif_SostDok, Traen_Dok = p_Traen_Dok, PatekaDok = p_PatekaDok, Vaznost_Dok = p_Vaznost_Dok
  WHERE Delov_God = p_Delov_God AND Arh_Broj = p_Arh_Broj AND PodBroevi = p_PodBroevi$$

-- The record goes with its picture, attached files and links.
CREATE PROCEDURE arh_BrisiArhDokumenti(IN p_Delov_God int, IN p_Arh_Broj int, IN p_PodBroevi int)
BEGIN
  DELETE FROM Arh_DocSlika WHERE Delov_God = p_Delov_God AND Arh_Broj = p_Arh_Broj AND PodBroevi = p_PodBroevi;
  DELETE FROM Arh_DrugiDoc WHERE Delov_God = p_Delov_God AND Arh_Broj = p_Arh_Broj AND PodBroevi = p_PodBroevi;
  DELETE FROM Arh_DokrVrska WHERE Delov_God = p_Delov_God AND Arh_Broj = p_Arh_Broj AND PodBroevi = p_PodBroevi;
  DELETE FROM Arh_Dokumenti WHERE Delov_God = p_Delov_God AND Arh_Broj = p_Arh_Broj AND PodBroevi = p_PodBroevi;
END$$

-- Highest archive number of the year (0 when none); the caller adds 1.
CREATE PROCEDURE arh_NajdiSleden_ArhBroj(IN p_Delov_God int, OUT p_Arh_Broj int, OUT p_RETURN_VALUE int)
BEGIN
  SET p_Arh_Broj = (SELECT IFNULL(MAX(Arh_Broj), 0) FROM Arh_Dokumenti WHERE Delov_God = p_Delov_God);
  SET p_RETURN_VALUE = 0;
END$$

-- Highest sub-number of the archive number (0 when none); the caller adds 1.
CREATE PROCEDURE arh_NajdiSleden_PodBroj(IN p_Delov_God int, IN p_Arh_Broj int, OUT p_PodBroevi int,
  OUT p_RETURN_VALUE int)
BEGIN
  SET p_PodBroevi = (SELECT IFNULL(MAX(PodBroevi), 0) FROM Arh_Dokumenti
    WHERE Delov_God = p_Delov_God AND Arh_Broj = p_Arh_Broj);
  SET p_RETURN_VALUE = 0;
END$$

-- The record's one picture.
CREATE PROCEDURE arh_ZacuvajDocSlika(IN p_Delov_God int, IN p_Arh_Broj int, IN p_PodBroevi int, IN p_SlikaDoc longblob)
  REPLACE INTO Arh_DocSlika (Delov_God, Arh_Broj, PodBroevi, SlikaDoc) VALUES (p_Delov_God, p_Arh_Broj, p_PodBroevi, p_SlikaDoc)$$
CREATE PROCEDURE arh_PodigniDocSlika(IN p_Delov_God int, IN p_Arh_Broj int, IN p_PodBroevi int)
  SELECT SlikaDoc FROM Arh_DocSlika WHERE Delov_God = p_Delov_God AND Arh_Broj = p_Arh_Broj AND PodBroevi = p_PodBroevi$$
CREATE PROCEDURE arh_BrisiDocSlika(IN p_Delov_God int, IN p_Arh_Broj int, IN p_PodBroevi int)
  DELETE FROM Arh_DocSlika WHERE Delov_God = p_Delov_God AND Arh_Broj = p_Arh_Broj AND PodBroevi = p_PodBroevi$$

-- The record's attached files, one row per file, in the order they were stored.
CREATE PROCEDURE arh_ZacuvajDrugiDoc(IN p_Delov_God int, IN p_Arh_Broj int, IN p_PodBroevi int,
  IN p_SlikaDoc longblob, IN p_PatekaDoc varchar(500))
  INSERT INTO Arh_DrugiDoc (Delov_God, Arh_Broj, PodBroevi, SlikaDoc, PatekaDoc)
  VALUES (p_Delov_God, p_Arh_Broj, p_PodBroevi, p_SlikaDoc, p_PatekaDoc)$$
CREATE PROCEDURE arh_PodigniDrugiDoc(IN p_Delov_God int, IN p_Arh_Broj int, IN p_PodBroevi int)
  SELECT PatekaDoc, SlikaDoc FROM Arh_DrugiDoc
  WHERE Delov_God = p_Delov_God AND Arh_Broj = p_Arh_Broj AND PodBroevi = p_PodBroevi ORDER BY Rbr$$
CREATE PROCEDURE arh_BrisiDrugiDoc(IN p_Delov_God int, IN p_Arh_Broj int, IN p_PodBroevi int)
  DELETE FROM Arh_DrugiDoc WHERE Delov_God = p_Delov_God AND Arh_Broj = p_Arh_Broj AND PodBroevi = p_PodBroevi$$
-- The stored files of a record picked in a report.
CREATE PROCEDURE arh_PodigniArhDokSoSliki(IN p_Delov_God int, IN p_Arh_Broj int, IN p_PodBroevi int)
  SELECT SlikaDoc, PatekaDoc FROM Arh_DrugiDoc
  WHERE Delov_God = p_Delov_God AND Arh_Broj = p_Arh_Broj AND PodBroevi = p_PodBroevi ORDER BY Rbr$$

-- Links of the record to accounting documents, with the document, its partner and its order.
CREATE PROCEDURE arh_ZacuvajDokrVrska(IN p_Delov_God int, IN p_Arh_Broj int, IN p_PodBroevi int,
  IN p_Sifra_Oe int, IN p_Sifra_Dok int, IN p_Broj_Dok int)
  INSERT INTO Arh_DokrVrska (Delov_God, Arh_Broj, PodBroevi, Sifra_Oe, Sifra_Dok, Broj_Dok)
  VALUES (p_Delov_God, p_Arh_Broj, p_PodBroevi, p_Sifra_Oe, p_Sifra_Dok, p_Broj_Dok)$$
CREATE PROCEDURE arh_PodigniArhDokrVrska(IN p_Delov_God int, IN p_Arh_Broj int, IN p_PodBroevi int)
  SELECT v.Sifra_Oe, v.Sifra_Dok, v.Broj_Dok, d.Datum_Dok, d.Sifra_Kup, k.Ime_Komint AS ImeKup, d.Opis,
    d.Iznos, d.Sifra_Nal, d.Broj_Nal, n.Datum_Nal
  FROM Arh_DokrVrska v
    LEFT JOIN Dokr d ON d.Sifra_Oe = v.Sifra_Oe AND d.Sifra_Dok = v.Sifra_Dok AND d.Broj_Dok = v.Broj_Dok
    LEFT JOIN Komint k ON k.Sif_Komint = d.Sifra_Kup
    LEFT JOIN Nalog n ON n.Sifra_Nal = d.Sifra_Nal AND n.Broj_Nal = d.Broj_Nal
  WHERE v.Delov_God = p_Delov_God AND v.Arh_Broj = p_Arh_Broj AND v.PodBroevi = p_PodBroevi
  ORDER BY v.Sifra_Oe, v.Sifra_Dok, v.Broj_Dok$$
CREATE PROCEDURE arh_BrisiArhDokrVrska(IN p_Delov_God int, IN p_Arh_Broj int, IN p_PodBroevi int)
  DELETE FROM Arh_DokrVrska WHERE Delov_God = p_Delov_God AND Arh_Broj = p_Arh_Broj AND PodBroevi = p_PodBroevi$$

-- Pick lists: numbers of a year (Sifra = number, Ime = sub-number), sub-numbers of a number.
CREATE PROCEDURE arh_PreglDok_ArhBroj(IN p_Delov_God int)
  SELECT Arh_Broj AS Sifra, PodBroevi AS Ime, Predmet, Datum_Arh FROM Arh_Dokumenti
  WHERE Delov_God = p_Delov_God ORDER BY Arh_Broj, PodBroevi$$
CREATE PROCEDURE arh_PreglPodBroevi_ArhBroj(IN p_Delov_God int, IN p_Arh_Broj int)
  SELECT PodBroevi AS Sifra, Predmet AS Ime, Datum_Arh FROM Arh_Dokumenti
  WHERE Delov_God = p_Delov_God AND Arh_Broj = p_Arh_Broj ORDER BY PodBroevi$$

-- Accounting documents of a partner (all partners without @Sifra_Kup) in the year of @Datum_Dok.
CREATE PROCEDURE arh_DajListaDokr_ZaKomint(IN p_Sifra_Kup int, IN p_Datum_Dok datetime)
  SELECT d.Sifra_Oe, d.Sifra_Dok, d.Broj_Dok, d.Datum_Dok, d.Iznos, d.Opis, d.Sifra_Nal, d.Broj_Nal, n.Datum_Nal
  FROM Dokr d LEFT JOIN Nalog n ON n.Sifra_Nal = d.Sifra_Nal AND n.Broj_Nal = d.Broj_Nal
  WHERE (p_Sifra_Kup IS NULL OR d.Sifra_Kup = p_Sifra_Kup) AND (p_Datum_Dok IS NULL OR d.Godina = YEAR(p_Datum_Dok))
  ORDER BY d.Datum_Dok, d.Sifra_Oe, d.Sifra_Dok, d.Broj_Dok$$

-- Accounting documents of the period for one configuration row that are not archived yet.
CREATE PROCEDURE arh_DajListaDokrZaArh(IN p_DatumOd datetime, IN p_DatumDo datetime, IN p_Sifra_Oe int,
  IN p_Sif_GrOrg varchar(6), IN p_Sifra_Dok int, IN p_Sifra_Nal int)
  SELECT d.Sifra_Oe AS Sifra_OE, d.Sifra_Dok, d.Broj_Dok, d.Godina, d.Datum_Dok, d.Sifra_Kup, d.Opis,
    d.Identif_Br, d.Iznos AS Toc200
  FROM Dokr d LEFT JOIN OrgEd o ON o.Sifra_Oe = d.Sifra_Oe
  WHERE d.Datum_Dok >= DATE(p_DatumOd) AND d.Datum_Dok < DATE(p_DatumDo) + INTERVAL 1 DAY
    AND (p_Sifra_Oe IS NULL OR d.Sifra_Oe = p_Sifra_Oe) AND (p_Sif_GrOrg IS NULL OR o.Sif_GrOrg = p_Sif_GrOrg)
    AND (p_Sifra_Dok IS NULL OR d.Sifra_Dok = p_Sifra_Dok) AND (p_Sifra_Nal IS NULL OR d.Sifra_Nal = p_Sifra_Nal)
    AND NOT EXISTS (SELECT 1 FROM Arh_DokrVrska v
      WHERE v.Sifra_Oe = d.Sifra_Oe AND v.Sifra_Dok = d.Sifra_Dok AND v.Broj_Dok = d.Broj_Dok)
  ORDER BY d.Datum_Dok, d.Sifra_Oe, d.Sifra_Dok, d.Broj_Dok$$
