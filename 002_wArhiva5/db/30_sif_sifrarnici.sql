DELIMITER $$
-- Partners (BazaKomint, with their bank accounts), employees (BazaRabotnik), org. units
-- (BazaOrgEd), the privileges of a user group per menu option (BazaPriv), per org. unit and
-- document type (BazaPrivOrgTip) and per concept (BazaPrivKoncept), and the password change
-- (PromLozinka). The code lists MaskKomint and MaskRabotnik look up come with their tables.

CREATE TABLE Banki (Sifra_Ban varchar(6) PRIMARY KEY, ImeBanka varchar(40))$$
CREATE TABLE Operatori (Sifraoper varchar(10) PRIMARY KEY, ImeOper varchar(40))$$
CREATE TABLE Opstini (Sif_Opst varchar(6) PRIMARY KEY, ImeOpst varchar(40))$$
CREATE TABLE Programi (Sif_Progr varchar(6) PRIMARY KEY, ImeProgr varchar(40))$$
CREATE TABLE RabMesta (Sif_RabMesto varchar(6) PRIMARY KEY, ImeRabMesto varchar(40))$$
CREATE TABLE StrSprema (Sif_StrSprema varchar(6) PRIMARY KEY, ImeStrSprema varchar(40))$$
CREATE TABLE Obrazovanie (Sif_Obraz varchar(6) PRIMARY KEY, ImeObraz varchar(40))$$
CREATE TABLE StsRabMesto (Sif_StsRabMesto varchar(6) PRIMARY KEY, ImeStsRabMesto varchar(40))$$
INSERT INTO TabeliSifrarnik VALUES ('Banki', 'Banki', 'Sifra_Ban', 'ImeBanka'),
  ('Operatori', 'Operatori', 'Sifraoper', 'ImeOper'), ('Opstini', 'Opstini', 'Sif_Opst', 'ImeOpst'),
  ('Programi', 'Programi', 'Sif_Progr', 'ImeProgr'), ('RabMesta', 'RabMesta', 'Sif_RabMesto', 'ImeRabMesto'),
  ('StrSprema', 'StrSprema', 'Sif_StrSprema', 'ImeStrSprema'), ('Obrazovanie', 'Obrazovanie', 'Sif_Obraz', 'ImeObraz'),
  ('StsRabMesto', 'StsRabMesto', 'Sif_StsRabMesto', 'ImeStsRabMesto')$$

-- A partner's bank accounts, numbered 1..n (RbrBan).
CREATE TABLE KomintBanki (Sif_Komint int, RbrBan int, Sifra_Ban varchar(6), Smetka varchar(25),
  ImeKor varchar(30), PRIMARY KEY (Sif_Komint, RbrBan))$$

CREATE PROCEDURE arh_PodigniKomint(IN p_Sif_Komint varchar(10))
  SELECT * FROM Komint WHERE Sif_Komint = p_Sif_Komint$$
CREATE PROCEDURE arh_PodigniKomintBanki(IN p_Sif_Komint int)
  SELECT b.RbrBan, b.Sifra_Ban, n.ImeBanka, b.Smetka, b.ImeKor FROM KomintBanki b
  LEFT JOIN Banki n ON n.Sifra_Ban = b.Sifra_Ban WHERE b.Sif_Komint = p_Sif_Komint ORDER BY b.RbrBan$$
CREATE PROCEDURE arh_ZacuvajKomint(IN p_Sif_Komint int, IN p_Ime_Komint varchar(30), IN p_Adresa varchar(30),
  IN p_Mesto varchar(15), IN p_Posta varchar(6), IN p_Danocen varchar(13), IN p_Smetka varchar(25),
  IN p_Banka varchar(30), IN p_Smetka2 varchar(35), IN p_Banka2 varchar(30), IN p_Zemja varchar(20),
  IN p_Sopst_Mat varchar(13), IN p_Telefon varchar(20), IN p_Fax varchar(20), IN p_AdrWeb varchar(30), IN p_ImaBanka char(1))
  INSERT INTO Komint VALUES (p_Sif_Komint, p_Ime_Komint, p_Adresa, p_Mesto, p_Posta, p_Danocen, p_Smetka, p_Banka,
    p_Smetka2, p_Banka2, p_Zemja, p_Sopst_Mat, p_Telefon, p_Fax, p_AdrWeb, p_ImaBanka)$$
CREATE PROCEDURE arh_IzmeniKomint(IN p_Sif_Komint int, IN p_Ime_Komint varchar(30), IN p_Adresa varchar(30),
  IN p_Mesto varchar(15), IN p_Posta varchar(6), IN p_Danocen varchar(13), IN p_Smetka varchar(25),
  IN p_Banka varchar(30), IN p_Smetka2 varchar(35), IN p_Banka2 varchar(30), IN p_Zemja varchar(20),
  IN p_Sopst_Mat varchar(13), IN p_Telefon varchar(20), IN p_Fax varchar(20), IN p_AdrWeb varchar(30), IN p_ImaBanka char(1))
  UPDATE Komint SET Ime_Komint = p_Ime_Komint, Adresa = p_Adresa, Mesto = p_Mesto, Posta = p_Posta,
    Danocen = p_Danocen, Smetka = p_Smetka, Banka = p_Banka, Smetka2 = p_Smetka2, Banka2 = p_Banka2, Zemja = p_Zemja,
    Sopst_Mat = p_Sopst_Mat, Telefon = p_Telefon, Fax = p_Fax, AdrWeb = p_AdrWeb, ImaBanka = p_ImaBanka
  WHERE Sif_Komint = p_Sif_Komint$$
CREATE PROCEDURE arh_BrisiKomint(IN p_Sif_Komint int)
  DELETE FROM Komint WHERE Sif_Komint = p_Sif_Komint$$
CREATE PROCEDURE arh_BrisiKomintBanki(IN p_Sif_Komint int)
  DELETE FROM KomintBanki WHERE Sif_Komint = p_Sif_Komint$$
CREATE PROCEDURE arh_ZacuvajKomintBanka(IN p_Sif_Komint int, IN p_RbrBan int, IN p_Sifra_Ban varchar(6),
  IN p_Smetka varchar(25), IN p_ImeKor varchar(30))
  INSERT INTO KomintBanki VALUES (p_Sif_Komint, p_RbrBan, p_Sifra_Ban, p_Smetka, p_ImeKor)$$

-- An employee with the names of its codes; the picture only when @DigniSlika = 'D'.
CREATE PROCEDURE arh_PodigniRabotnik(IN p_Sifra_Rab varchar(10), IN p_DigniSlika char(1))
  SELECT r.Sifra_Rab, r.ImeRab, r.Sifra_Oe, r.Sifra_Firma, r.Sifraoper, r.Sif_Opst_Zivee, r.Sif_Progr, r.Sif_RabMesto,
    r.Sif_StrSprema, r.Sif_Obraz, r.Sif_StsRabMesto, r.Sif_Banka, r.Adresa, r.Adresa2, r.Telefon_Doma, r.Telefon_Mob,
    r.email_Adr, r.Br_Obleka, r.Br_Cevli, r.Br_Kapa, r.Br_Dogovor_Rab, r.Bracen_Sts, r.Krvna_Grupa, r.DatumRag,
    r.MestoRag, r.Mat_Br, r.Reg_Br, r.Dali_Danok, r.RabMesto, r.Smeni_Rab, r.Nacin_Ispl, r.Rab_Smetka, r.Invalid,
    r.Br_ZdrLeg, r.Pov_Smetka, r.Pol, r.Vid_Staz, r.IdCard, r.Staz_Vk, r.Br_Boda, r.Koef_Sloz, r.Proc_0047,
    r.Proc_BenStaz, r.Dog_brutoplata, IF(p_DigniSlika = 'D', r.Slika, NULL) AS Slika, o.ImeOE AS ImeOrg, op.ImeOper,
    os.ImeOpst AS ImeOpstZivee, pr.ImeProgr, rm.ImeRabMesto, ss.ImeStrSprema, ob.ImeObraz, st.ImeStsRabMesto, b.ImeBanka
  FROM Rabotnik r LEFT JOIN OrgEd o ON o.Sifra_Oe = r.Sifra_Oe LEFT JOIN Operatori op ON op.Sifraoper = r.Sifraoper
    LEFT JOIN Opstini os ON os.Sif_Opst = r.Sif_Opst_Zivee LEFT JOIN Programi pr ON pr.Sif_Progr = r.Sif_Progr
    LEFT JOIN RabMesta rm ON rm.Sif_RabMesto = r.Sif_RabMesto LEFT JOIN StrSprema ss ON ss.Sif_StrSprema = r.Sif_StrSprema
    LEFT JOIN Obrazovanie ob ON ob.Sif_Obraz = r.Sif_Obraz LEFT JOIN StsRabMesto st ON st.Sif_StsRabMesto = r.Sif_StsRabMesto
    LEFT JOIN Banki b ON b.Sifra_Ban = r.Sif_Banka
  WHERE r.Sifra_Rab = p_Sifra_Rab$$

-- New (@Nov = 'D') or changed employee; the picture stays as it is.
CREATE PROCEDURE arh_ZacuvajRabotnik(IN p_Nov char(1), IN p_Sifra_Rab int, IN p_ImeRab varchar(30), IN p_Sifra_Oe smallint,
  IN p_Sifra_Firma int, IN p_Sifraoper varchar(10), IN p_Sif_Opst_Zivee varchar(6), IN p_Sif_Progr varchar(6),
  IN p_Sif_RabMesto varchar(6), IN p_Sif_StrSprema varchar(6), IN p_Sif_Obraz varchar(6), IN p_Sif_StsRabMesto varchar(6),
  IN p_Sif_Banka varchar(6), IN p_Adresa varchar(30), IN p_Adresa2 varchar(30), IN p_Telefon_Doma varchar(20),
  IN p_Telefon_Mob varchar(20), IN p_email_Adr varchar(30), IN p_Br_Obleka varchar(5), IN p_Br_Cevli varchar(5),
  IN p_Br_Kapa varchar(5), IN p_Br_Dogovor_Rab varchar(20), IN p_Bracen_Sts char(1), IN p_Krvna_Grupa varchar(5),
  IN p_DatumRag datetime, IN p_MestoRag varchar(50), IN p_Mat_Br varchar(13), IN p_Reg_Br varchar(10),
  IN p_Dali_Danok char(1), IN p_RabMesto varchar(15), IN p_Smeni_Rab char(1), IN p_Nacin_Ispl char(1),
  IN p_Rab_Smetka varchar(25), IN p_Invalid char(1), IN p_Br_ZdrLeg varchar(12), IN p_Pov_Smetka varchar(25),
  IN p_Pol char(1), IN p_Vid_Staz varchar(4), IN p_IdCard varchar(10), IN p_Staz_Vk int, IN p_Br_Boda decimal(18,2),
  IN p_Koef_Sloz decimal(18,4), IN p_Proc_0047 decimal(18,2), IN p_Proc_BenStaz decimal(18,2), IN p_Dog_brutoplata decimal(18,2))
BEGIN
  IF p_Nov = 'D' THEN
    INSERT INTO Rabotnik (Sifra_Rab) VALUES (p_Sifra_Rab);
  END IF;
  UPDATE Rabotnik SET ImeRab = p_ImeRab, Sifra_Oe = p_Sifra_Oe, Sifra_Firma = p_Sifra_Firma, Sifraoper = p_Sifraoper,
    Sif_Opst_Zivee = p_Sif_Opst_Zivee, Sif_Progr = p_Sif_Progr, Sif_RabMesto = p_Sif_RabMesto, Sif_StrSprema = p_Sif_StrSprema,
    Sif_Obraz = p_Sif_Obraz, Sif_StsRabMesto = p_Sif_StsRabMesto, Sif_Banka = p_Sif_Banka, Adresa = p_Adresa,
    Adresa2 = p_Adresa2, Telefon_Doma = p_Telefon_Doma, Telefon_Mob = p_Telefon_Mob, email_Adr = p_email_Adr,
    Br_Obleka = p_Br_Obleka, Br_Cevli = p_Br_Cevli, Br_Kapa = p_Br_Kapa, Br_Dogovor_Rab = p_Br_Dogovor_Rab,
    Bracen_Sts = p_Bracen_Sts, Krvna_Grupa = p_Krvna_Grupa, DatumRag = p_DatumRag, MestoRag = p_MestoRag,
    Mat_Br = p_Mat_Br, Reg_Br = p_Reg_Br, Dali_Danok = p_Dali_Danok, RabMesto = p_RabMesto, Smeni_Rab = p_Smeni_Rab,
    Nacin_Ispl = p_Nacin_Ispl, Rab_Smetka = p_Rab_Smetka, Invalid = p_Invalid, Br_ZdrLeg = p_Br_ZdrLeg,
    Pov_Smetka = p_Pov_Smetka, Pol = p_Pol, Vid_Staz = p_Vid_Staz, IdCard = p_IdCard, Staz_Vk = p_Staz_Vk,
    Br_Boda = p_Br_Boda, Koef_Sloz = p_Koef_Sloz, Proc_0047 = p_Proc_0047, Proc_BenStaz = p_Proc_BenStaz,
    Dog_brutoplata = p_Dog_brutoplata
  WHERE Sifra_Rab = p_Sifra_Rab;
END$$
CREATE PROCEDURE arh_BrisiRabotnik(IN p_Sifra_Rab int)
  DELETE FROM Rabotnik WHERE Sifra_Rab = p_Sifra_Rab$$

CREATE PROCEDURE arh_PodigniOrgEd(IN p_Sifra_Oe varchar(10))
  SELECT Sifra_Oe, ImeOE, Sif_GrOrg FROM OrgEd WHERE Sifra_Oe = p_Sifra_Oe$$
CREATE PROCEDURE arh_ZacuvajOrgEd(IN p_Sifra_Oe smallint, IN p_ImeOE varchar(40), IN p_Sif_GrOrg varchar(6))
  INSERT INTO OrgEd (Sifra_Oe, ImeOE, Sif_GrOrg) VALUES (p_Sifra_Oe, p_ImeOE, p_Sif_GrOrg)$$
CREATE PROCEDURE arh_IzmeniOrgEd(IN p_Sifra_Oe smallint, IN p_ImeOE varchar(40), IN p_Sif_GrOrg varchar(6))
  UPDATE OrgEd SET ImeOE = p_ImeOE, Sif_GrOrg = p_Sif_GrOrg WHERE Sifra_Oe = p_Sifra_Oe$$
CREATE PROCEDURE arh_BrisiOrgEd(IN p_Sifra_Oe smallint)
  DELETE FROM OrgEd WHERE Sifra_Oe = p_Sifra_Oe$$

-- Privileges per option (table Privilegii, read by arh_ZemiPrivilegii): the group itself, then
-- its rows are cleared and written again one by one.
CREATE PROCEDURE arh_PodigniPriv(IN p_Sifra_GrKor varchar(12))
  SELECT Sifra_GrKor, ImeGrKor FROM GrupiKor WHERE Sifra_GrKor = p_Sifra_GrKor$$
CREATE PROCEDURE arh_BrisiPrivilegii(IN p_Sifra_GrKor varchar(12))
  DELETE FROM Privilegii WHERE Sifra_GrKor = p_Sifra_GrKor$$
CREATE PROCEDURE arh_ZacuvajPrivilegija(IN p_Sifra_GrKor varchar(12), IN p_Moznost varchar(40), IN p_Vleguvanje char(1))
  INSERT INTO Privilegii (Sifra_GrKor, Moznost, Vleguvanje) VALUES (p_Sifra_GrKor, p_Moznost, p_Vleguvanje)$$

-- May the group work with the org. unit's documents of a type ('D'/'N').
CREATE TABLE PrivOrgTip (Sifra_GrKor varchar(12), Sifra_Oe smallint, Sifra_Dok int, Dozvola char(1),
  PRIMARY KEY (Sifra_GrKor, Sifra_Oe, Sifra_Dok))$$
CREATE PROCEDURE arh_PodigniPrivOrgTip(IN p_Sifra_GrKor varchar(12), IN p_Sifra_Oe smallint, IN p_Sifra_Dok int)
  SELECT Sifra_GrKor, Sifra_Oe, Sifra_Dok, Dozvola FROM PrivOrgTip
  WHERE Sifra_GrKor = p_Sifra_GrKor AND Sifra_Oe = p_Sifra_Oe AND Sifra_Dok = p_Sifra_Dok$$
CREATE PROCEDURE arh_ZacuvajPrivOrgTip(IN p_Sifra_GrKor varchar(12), IN p_Sifra_Oe smallint, IN p_Sifra_Dok int, IN p_Dozvola char(1))
  INSERT INTO PrivOrgTip VALUES (p_Sifra_GrKor, p_Sifra_Oe, p_Sifra_Dok, p_Dozvola)
  ON DUPLICATE KEY UPDATE Dozvola = p_Dozvola$$
CREATE PROCEDURE arh_BrisiPrivOrgTip(IN p_Sifra_GrKor varchar(12), IN p_Sifra_Oe smallint, IN p_Sifra_Dok int)
  DELETE FROM PrivOrgTip WHERE Sifra_GrKor = p_Sifra_GrKor AND Sifra_Oe = p_Sifra_Oe AND Sifra_Dok = p_Sifra_Dok$$

-- Code list of concepts with the group's privilege on each ('D'/'N').
CREATE TABLE PrivKoncept (Sifra_GrKor varchar(12), Koncept varchar(20), ImeKoncept varchar(40), Dozvola char(1),
  PRIMARY KEY (Sifra_GrKor, Koncept))$$
CREATE PROCEDURE arh_PodigniPrivKoncept(IN p_Sifra_GrKor varchar(12), IN p_Koncept varchar(20))
  SELECT Sifra_GrKor, Koncept, ImeKoncept, Dozvola FROM PrivKoncept WHERE Sifra_GrKor = p_Sifra_GrKor AND Koncept = p_Koncept$$
CREATE PROCEDURE arh_ZacuvajPrivKoncept(IN p_Sifra_GrKor varchar(12), IN p_Koncept varchar(20), IN p_ImeKoncept varchar(40), IN p_Dozvola char(1))
  INSERT INTO PrivKoncept VALUES (p_Sifra_GrKor, p_Koncept, p_ImeKoncept, p_Dozvola)
  ON DUPLICATE KEY UPDATE ImeKoncept = p_ImeKoncept, Dozvola = p_Dozvola$$
CREATE PROCEDURE arh_BrisiPrivKoncept(IN p_Sifra_GrKor varchar(12), IN p_Koncept varchar(20))
  DELETE FROM PrivKoncept WHERE Sifra_GrKor = p_Sifra_GrKor AND Koncept = p_Koncept$$

-- The logged-in account's own password (the MariaDB account's: the next log-in needs it).
CREATE PROCEDURE arh_PromeniLozinka(IN p_Nova varchar(100)) SQL SECURITY INVOKER
  EXECUTE IMMEDIATE CONCAT('SET PASSWORD = PASSWORD(', QUOTE(p_Nova), ')')$$
