-- The archive database `arhiva`, MariaDB dialect.
-- How the files of this folder are loaded: start.sh (re)creates the database and feeds every *.sql
-- file here, in name order, to the mariadb command-line client (`mariadb arhiva < file`): first
-- 01_schema.sql (tables), then the procedures by area (10_..., 20_..., ...), then 90_seed.sql.
-- A file that defines procedures starts with `DELIMITER $$` and ends each statement with `$$`;
-- other files use `;`. New areas add their own files (NN_area.sql) in the same form.
-- Procedures follow the program's SqlClient calls: parameter @X of a call is p_X here; the call's
-- ReturnValue (e.g. @Greska) is OUT p_RETURN_VALUE; errors are raised with
-- SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '...', MYSQL_ERRNO = 50000.
-- Table names are case-insensitive (lower_case_table_names=1).

-- Configuration: one row; one column per setting (arh_Konfig adds columns). Read by TekParam:
--   DelovGod           working year (TekParam.DelovGod; set by arh_PromeniDelovGod)
--   Drzava             MK / AL / SR (TekParam.Drzava)
--   DaliFtp            D = attached files on the FTP server (TekParam.DaliFtp)
--   ResetirajPodvid    D = a new archive document clears the sub-kind (TekParam.ResetirajPodvid)
--   StazVoMeseci       D = employee's service in months (TekParam.StazVoMeseci)
--   DefTimeOutIzv      report command timeout in seconds (TekParam.DefTimeOutIzv)
--   and through TekParam.ZemiStr(column name):
--   SlikaDocPodigni    D = one picture per archive document, B = attached files (browser)
--   ArhivaSoCFMA       D = archive documents are linked to accounting documents
--   patekaFtp          ftp://host/dir/ prefix of attached files in FTP mode; username, pass: its account
--   gledaj_dandokmaska, kom_banki_sifr (D = partners' bank fields hidden), SlikaRabPodigni (D = employee picture)
CREATE TABLE Konfig (
  DelovGod int, Drzava char(2), DaliFtp char(1), ResetirajPodvid char(1), StazVoMeseci char(1),
  DefTimeOutIzv int, SlikaDocPodigni char(1), ArhivaSoCFMA char(1), patekaFtp varchar(200),
  username varchar(50), pass varchar(50), gledaj_dandokmaska char(1), kom_banki_sifr char(1),
  SlikaRabPodigni char(1));

-- Users and user groups: a MariaDB account name (the program's log-in) and its group
-- (Korisnik.OdrGrupaKorisnici; "db_owner" has every right). GrupiKor is the "SYSUSERS" lookup.
CREATE TABLE GrupiKor (Sifra_GrKor varchar(12) PRIMARY KEY, ImeGrKor varchar(40));
CREATE TABLE Korisnici (Korisnik varchar(80) PRIMARY KEY, Sifra_GrKor varchar(12) NOT NULL);

-- Code tables of the archive.
CREATE TABLE ArhVidDokum (Sif_VidDok char(2) PRIMARY KEY, ImeVidDok varchar(50));
CREATE TABLE ArhSostDok (Sif_SostDok smallint PRIMARY KEY, ImeSostDok varchar(50));
CREATE TABLE ArhPodVidDok (Sif_PodVid char(4) PRIMARY KEY, ImePodVid varchar(50), Sif_VidDok char(2),
  Trajnost int, Pec_PodBroevi char(1), Naslov1 varchar(60), Naslov2 varchar(60), Naslov3 varchar(60));
CREATE TABLE ArhDefPotpis (Sifra_Oe smallint, Rbr_Potpis smallint, Sifra_rab int,
  PRIMARY KEY (Sifra_Oe, Rbr_Potpis));
-- Automatic archiving: 0 / '0' = not set (Delov_God 0: the document's year; Arh_Broj 0: next number).
CREATE TABLE KonfArhDokAvt (Sifra_Dok int, Sif_GrOrg varchar(6), Sifra_Nal int, Arh_Broj int,
  Delov_God int, Sif_PodVid char(4), PRIMARY KEY (Sifra_Dok, Sif_GrOrg, Sifra_Nal, Arh_Broj, Delov_God));
-- Archive number (text, as typed) a user group may use in a year, per org. unit, with its operator.
CREATE TABLE KonfArhDozvBr (Sifra_GrKor varchar(12), Sifra_Oe smallint, Delov_God varchar(4),
  Arh_Broj varchar(10), Sifraoper varchar(10), PRIMARY KEY (Sifra_GrKor, Sifra_Oe));

-- Archive documents, their one picture, their attached files and their links to accounting documents.
CREATE TABLE Arh_Dokumenti (Delov_God int, Arh_Broj int, PodBroevi int, Predmet varchar(200),
  Datum_Dok datetime, Sifra_Kup int, Ime_Lice varchar(100), BrojDok varchar(30), Sifra_Oe smallint,
  Datum_Arh datetime, Sif_PodVid char(4), Br_Lista_Dok int, Iznos_Dok decimal(18,2), Sif_SostDok smallint,
  Traen_Dok char(1), PatekaDok varchar(255), Vaznost_Dok datetime,
  PRIMARY KEY (Delov_God, Arh_Broj, PodBroevi));
CREATE TABLE Arh_DocSlika (Delov_God int, Arh_Broj int, PodBroevi int, SlikaDoc longblob,
  PRIMARY KEY (Delov_God, Arh_Broj, PodBroevi));
-- SlikaDoc: the file's bytes (NULL in FTP mode); PatekaDoc: its original path, or ftp://host/dir/file.
CREATE TABLE Arh_DrugiDoc (Rbr int AUTO_INCREMENT PRIMARY KEY, Delov_God int, Arh_Broj int,
  PodBroevi int, SlikaDoc longblob, PatekaDoc varchar(500), KEY (Delov_God, Arh_Broj, PodBroevi));
CREATE TABLE Arh_DokrVrska (Delov_God int, Arh_Broj int, PodBroevi int, Sifra_Oe int, Sifra_Dok int,
  Broj_Dok int, PRIMARY KEY (Delov_God, Arh_Broj, PodBroevi, Sifra_Oe, Sifra_Dok, Broj_Dok));

-- Filled by the other parts of the larger program: org. units and their groups, partners,
-- employees, firms, document and order types, accounting documents (Dokr) with the order (Nalog)
-- that books each, employees' clock-in/out entries.
CREATE TABLE GrOrg (Sif_GrOrg varchar(6) PRIMARY KEY, ImeGrOrg varchar(40));
CREATE TABLE OrgEd (Sifra_Oe smallint PRIMARY KEY, ImeOE varchar(40), Sif_GrOrg varchar(6));
CREATE TABLE TipDok (Sifra_Dok int PRIMARY KEY, ImeDok varchar(40));
CREATE TABLE TipNal (Sifra_Nal int PRIMARY KEY, ImeNal varchar(40));
CREATE TABLE Firmi (Sifra_Firma int PRIMARY KEY, ImeFirma varchar(40));
CREATE TABLE Komint (Sif_Komint int PRIMARY KEY, Ime_Komint varchar(30), Adresa varchar(30),
  Mesto varchar(15), Posta varchar(6), Danocen varchar(13), Smetka varchar(25), Banka varchar(30),
  Smetka2 varchar(35), Banka2 varchar(30), Zemja varchar(20), Sopst_Mat varchar(13), Telefon varchar(20),
  Fax varchar(20), AdrWeb varchar(30), ImaBanka char(1));
CREATE TABLE Rabotnik (Sifra_Rab int PRIMARY KEY, ImeRab varchar(30), Sifra_Oe smallint, Sifra_Firma int,
  Sifraoper varchar(10), Sif_Opst_Zivee varchar(6), Sif_Progr varchar(6), Sif_RabMesto varchar(6),
  Sif_StrSprema varchar(6), Sif_Obraz varchar(6), Sif_StsRabMesto varchar(6), Sif_Banka varchar(6),
  Adresa varchar(30), Adresa2 varchar(30), Telefon_Doma varchar(20), Telefon_Mob varchar(20),
  email_Adr varchar(30), Br_Obleka varchar(5), Br_Cevli varchar(5), Br_Kapa varchar(5),
  Br_Dogovor_Rab varchar(20), Bracen_Sts char(1), Krvna_Grupa varchar(5), DatumRag datetime,
  MestoRag varchar(50), Mat_Br varchar(13), Reg_Br varchar(10), Dali_Danok char(1), RabMesto varchar(15),
  Smeni_Rab char(1), Nacin_Ispl char(1), Rab_Smetka varchar(25), Invalid char(1), Br_ZdrLeg varchar(12),
  Pov_Smetka varchar(25), Pol char(1), Vid_Staz varchar(4), IdCard varchar(10), Staz_Vk int,
  Br_Boda decimal(18,2), Koef_Sloz decimal(18,4), Proc_0047 decimal(18,2), Proc_BenStaz decimal(18,2),
  Dog_brutoplata decimal(18,2), Slika longblob);
CREATE TABLE Dokr (Sifra_Oe smallint, Sifra_Dok int, Broj_Dok int, Godina int, Datum_Dok datetime,
  Sifra_Kup int, Iznos decimal(18,2), Opis varchar(100), Identif_Br varchar(30), Sifra_Nal int,
  Broj_Nal int, PRIMARY KEY (Sifra_Oe, Sifra_Dok, Broj_Dok));
CREATE TABLE Nalog (Sifra_Nal int, Broj_Nal int, Datum_Nal datetime, PRIMARY KEY (Sifra_Nal, Broj_Nal));
CREATE TABLE VlIzlRab (Sifra_Rab int, Datum datetime, Kod char(1), PRIMARY KEY (Sifra_Rab, Datum));

-- All codes and names in one table (Tabela = code table's name), filled by sp_tlk_polni_Site1Sif.
CREATE TABLE Site1Sif (Tabela varchar(20), Sifra varchar(20), Ime varchar(60), PRIMARY KEY (Tabela, Sifra));

-- Archive documents with the names of their codes, for the books (reports).
CREATE VIEW Arh_DokumentiPregled AS
  SELECT a.Delov_God, a.Arh_Broj, a.PodBroevi, a.Datum_Arh, a.Predmet, a.Datum_Dok, a.BrojDok,
    a.Sifra_Kup, k.Ime_Komint, a.Ime_Lice, a.Sifra_Oe, o.ImeOE, a.Sif_PodVid, p.ImePodVid, p.Sif_VidDok,
    a.Sif_SostDok, s.ImeSostDok, a.Br_Lista_Dok, a.Iznos_Dok, a.Traen_Dok, a.Vaznost_Dok
  FROM Arh_Dokumenti a LEFT JOIN Komint k ON k.Sif_Komint = a.Sifra_Kup
    LEFT JOIN OrgEd o ON o.Sifra_Oe = a.Sifra_Oe LEFT JOIN ArhPodVidDok p ON p.Sif_PodVid = a.Sif_PodVid
    LEFT JOIN ArhSostDok s ON s.Sif_SostDok = a.Sif_SostDok;
