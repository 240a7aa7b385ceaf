DELIMITER $$
-- Reports (ArhivaIzvestai.vb). The books return Delov_God, Arh_Broj, PodBroevi first: picking a
-- row opens that record's stored files. Periods are by archiving date, both days included.

CREATE PROCEDURE arh_Delovodnik(IN p_DatumOd datetime, IN p_DatumDo datetime)
  SELECT * FROM Arh_DokumentiPregled
  WHERE Datum_Arh >= DATE(p_DatumOd) AND Datum_Arh < DATE(p_DatumDo) + INTERVAL 1 DAY
  ORDER BY Delov_God, Arh_Broj, PodBroevi$$

-- @OrgEd: the ticked org. units as codes separated by commas (spaces, quotes and brackets ignored).
CREATE PROCEDURE arh_KnigaPodVidDok(IN p_DatumOd datetime, IN p_DatumDo datetime, IN p_Sif_PodVid varchar(4),
  IN p_OrgEd varchar(2000), IN p_Sifra_Kup_Od int, IN p_Sifra_Kup_Do int, IN p_Broj_Od int, IN p_Broj_Do int)
  SELECT * FROM Arh_DokumentiPregled
  WHERE Datum_Arh >= DATE(p_DatumOd) AND Datum_Arh < DATE(p_DatumDo) + INTERVAL 1 DAY
    AND (p_Sif_PodVid IS NULL OR Sif_PodVid = p_Sif_PodVid)
    AND (p_OrgEd IS NULL OR FIND_IN_SET(Sifra_Oe, REGEXP_REPLACE(p_OrgEd, '[^0-9,]', '')) > 0)
    AND (p_Sifra_Kup_Od IS NULL OR Sifra_Kup >= p_Sifra_Kup_Od) AND (p_Sifra_Kup_Do IS NULL OR Sifra_Kup <= p_Sifra_Kup_Do)
    AND (p_Broj_Od IS NULL OR Arh_Broj >= p_Broj_Od) AND (p_Broj_Do IS NULL OR Arh_Broj <= p_Broj_Do)
  ORDER BY Delov_God, Arh_Broj, PodBroevi$$

-- By kind (through the sub-kinds), optionally by validity date.
CREATE PROCEDURE arh_KnigaVidDok(IN p_DatumOd datetime, IN p_DatumDo datetime, IN p_Sif_VidDok varchar(2),
  IN p_DatVazOd datetime, IN p_DatVazDo datetime)
  SELECT * FROM Arh_DokumentiPregled
  WHERE Datum_Arh >= DATE(p_DatumOd) AND Datum_Arh < DATE(p_DatumDo) + INTERVAL 1 DAY
    AND (p_Sif_VidDok IS NULL OR Sif_VidDok = p_Sif_VidDok)
    AND (p_DatVazOd IS NULL OR Vaznost_Dok >= DATE(p_DatVazOd))
    AND (p_DatVazDo IS NULL OR Vaznost_Dok < DATE(p_DatVazDo) + INTERVAL 1 DAY)
  ORDER BY Delov_God, Arh_Broj, PodBroevi$$

-- Listing of a code table named by @Tabela (any case); @Uslov = the year for KonfArhDokAvt.
CREATE PROCEDURE arh_Matic_Pregled(IN p_Tabela varchar(40), IN p_Uslov varchar(15))
BEGIN
  CASE UPPER(TRIM(p_Tabela))
    WHEN 'ORGED' THEN SELECT o.Sifra_Oe, o.ImeOE, o.Sif_GrOrg, g.ImeGrOrg
      FROM OrgEd o LEFT JOIN GrOrg g ON g.Sif_GrOrg = o.Sif_GrOrg ORDER BY o.Sifra_Oe;
    WHEN 'KOMINT' THEN SELECT * FROM Komint ORDER BY Sif_Komint;
    WHEN 'RABOTNIK' THEN SELECT r.Sifra_Rab, r.ImeRab, r.Sifra_Oe, o.ImeOE, r.Adresa, r.Telefon_Doma,
      r.Telefon_Mob, r.email_Adr FROM Rabotnik r LEFT JOIN OrgEd o ON o.Sifra_Oe = r.Sifra_Oe ORDER BY r.Sifra_Rab;
    WHEN 'ARHVIDDOKUM' THEN SELECT * FROM ArhVidDokum ORDER BY Sif_VidDok;
    WHEN 'ARHPODVIDDOK' THEN SELECT p.*, v.ImeVidDok
      FROM ArhPodVidDok p LEFT JOIN ArhVidDokum v ON v.Sif_VidDok = p.Sif_VidDok ORDER BY p.Sif_PodVid;
    WHEN 'ARHSOSTDOK' THEN SELECT * FROM ArhSostDok ORDER BY Sif_SostDok;
    WHEN 'ARHDEFPOTPIS' THEN SELECT d.Sifra_Oe, o.ImeOE, d.Rbr_Potpis, d.Sifra_rab, r.ImeRab
      FROM ArhDefPotpis d LEFT JOIN OrgEd o ON o.Sifra_Oe = d.Sifra_Oe LEFT JOIN Rabotnik r ON r.Sifra_Rab = d.Sifra_rab
      ORDER BY d.Sifra_Oe, d.Rbr_Potpis;
    WHEN 'KONFARHDOKAVT' THEN SELECT k.*, g.ImeGrOrg, t.ImeDok, n.ImeNal, p.ImePodVid
      FROM KonfArhDokAvt k LEFT JOIN GrOrg g ON g.Sif_GrOrg = k.Sif_GrOrg LEFT JOIN TipDok t ON t.Sifra_Dok = k.Sifra_Dok
        LEFT JOIN TipNal n ON n.Sifra_Nal = k.Sifra_Nal LEFT JOIN ArhPodVidDok p ON p.Sif_PodVid = k.Sif_PodVid
      WHERE p_Uslov IS NULL OR k.Delov_God = TRIM(p_Uslov)
      ORDER BY k.Delov_God, k.Sifra_Dok, k.Sif_GrOrg, k.Sifra_Nal, k.Arh_Broj;
    ELSE SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'Nepoznata tabela', MYSQL_ERRNO = 50000;
  END CASE;
END$$

-- Listing of the allowed numbers; @Tabela is sent by the caller and not needed here.
CREATE PROCEDURE arh_PodigniKonfArhDozvBr_Pregled(IN p_Tabela varchar(40))
  SELECT z.Sifra_GrKor, g.ImeGrKor, z.Sifra_Oe, o.ImeOE, z.Delov_God, z.Arh_Broj
  FROM KonfArhDozvBr z LEFT JOIN GrupiKor g ON g.Sifra_GrKor = z.Sifra_GrKor LEFT JOIN OrgEd o ON o.Sifra_Oe = z.Sifra_Oe
  ORDER BY z.Sifra_GrKor, z.Sifra_Oe$$

-- Users by user group.
CREATE PROCEDURE sp_KorVoGrupi()
  SELECT k.Sifra_GrKor, g.ImeGrKor, k.Korisnik FROM Korisnici k LEFT JOIN GrupiKor g ON g.Sifra_GrKor = k.Sifra_GrKor
  ORDER BY k.Sifra_GrKor, k.Korisnik$$
