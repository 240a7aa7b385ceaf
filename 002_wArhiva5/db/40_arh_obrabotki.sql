DELIMITER $$
-- Configuration and processing jobs (ObrKonfigIzm, ObrPromDelovGod, ObrPolniSite1Sif,
-- ObrTruncateLog, ObrPopraviVlIzl).

-- Current value of configuration field @Pole as text; NULL when there is no such field.
CREATE PROCEDURE arh_KonfigPole(IN p_Pole varchar(64), OUT p_Vred varchar(50))
BEGIN
  SET p_Vred = NULL, @arh_vred = NULL;
  IF EXISTS (SELECT 1 FROM information_schema.COLUMNS
             WHERE TABLE_SCHEMA = DATABASE() AND TABLE_NAME = 'konfig' AND COLUMN_NAME = p_Pole) THEN
    EXECUTE IMMEDIATE CONCAT('SELECT `', REPLACE(p_Pole, '`', '``'), '` INTO @arh_vred FROM Konfig LIMIT 1');
    SET p_Vred = LEFT(@arh_vred, 50);
  END IF;
END$$

-- With @Akcija 'D': adds field @Pole of type @DataType(@Golemina) to the configuration when it
-- is missing, then sets it to @Vrednost (a text value may arrive in single quotes).
CREATE PROCEDURE arh_Konfig(IN p_Pole varchar(64), IN p_DataType varchar(20), IN p_Golemina varchar(10),
  IN p_Vrednost varchar(255), IN p_Akcija varchar(1))
BEGIN
  IF p_Akcija = 'D' THEN
    IF p_Pole IS NULL OR p_Pole NOT REGEXP '^[A-Za-z_][A-Za-z0-9_]*$' THEN
      SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'Nevalidno ime na pole', MYSQL_ERRNO = 50000;
    END IF;
    IF NOT EXISTS (SELECT 1 FROM information_schema.COLUMNS
                   WHERE TABLE_SCHEMA = DATABASE() AND TABLE_NAME = 'konfig' AND COLUMN_NAME = p_Pole) THEN
      IF IFNULL(LOWER(p_DataType), '') NOT IN ('char', 'varchar', 'int', 'smallint', 'decimal', 'smalldatetime')
         OR IFNULL(p_Golemina, '0') NOT REGEXP '^[0-9]+(,[0-9]+)?$' THEN
        SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'Nevaliden tip na pole', MYSQL_ERRNO = 50000;
      END IF;
      EXECUTE IMMEDIATE CONCAT('ALTER TABLE Konfig ADD `', p_Pole, '` ',
        IF(LOWER(p_DataType) = 'smalldatetime', 'datetime', LOWER(p_DataType)),
        IF(p_Golemina IS NULL, IF(LOWER(p_DataType) = 'varchar', '(1)', ''), CONCAT('(', p_Golemina, ')')));
    END IF;
    SET @arh_vred = IF(p_Vrednost LIKE '''%''', SUBSTRING(p_Vrednost, 2, CHAR_LENGTH(p_Vrednost) - 2), p_Vrednost);
    EXECUTE IMMEDIATE CONCAT('UPDATE Konfig SET `', p_Pole, '` = ?') USING @arh_vred;
  END IF;
END$$

-- The working year.
CREATE PROCEDURE arh_PromeniDelovGod(IN p_Delov_God varchar(4))
  UPDATE Konfig SET DelovGod = NULLIF(p_Delov_God, '')$$

-- Fills Site1Sif afresh with the codes and names of every code table.
CREATE PROCEDURE sp_tlk_polni_Site1Sif()
BEGIN
  DELETE FROM Site1Sif;
  INSERT INTO Site1Sif (Tabela, Sifra, Ime)
    SELECT 'ArhVidDokum', Sif_VidDok, ImeVidDok FROM ArhVidDokum
    UNION ALL SELECT 'ArhPodVidDok', Sif_PodVid, ImePodVid FROM ArhPodVidDok
    UNION ALL SELECT 'ArhSostDok', Sif_SostDok, ImeSostDok FROM ArhSostDok
    UNION ALL SELECT 'GrOrg', Sif_GrOrg, ImeGrOrg FROM GrOrg
    UNION ALL SELECT 'OrgEd', Sifra_Oe, ImeOE FROM OrgEd
    UNION ALL SELECT 'TipDok', Sifra_Dok, ImeDok FROM TipDok
    UNION ALL SELECT 'TipNal', Sifra_Nal, ImeNal FROM TipNal
    UNION ALL SELECT 'Komint', Sif_Komint, Ime_Komint FROM Komint
    UNION ALL SELECT 'Rabotnik', Sifra_Rab, ImeRab FROM Rabotnik
    UNION ALL SELECT 'Firmi', Sifra_Firma, ImeFirma FROM Firmi;
END$$

-- The server's logs of database @Baza: closed and started afresh; binary logs, if kept, purged.
CREATE PROCEDURE sp_tlk_Truncate_Log(IN p_Baza varchar(64))
BEGIN
  IF NOT EXISTS (SELECT 1 FROM information_schema.SCHEMATA WHERE SCHEMA_NAME = p_Baza) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'Nepostoecka baza', MYSQL_ERRNO = 50000;
  END IF;
  FLUSH LOGS;
  IF @@log_bin = 1 THEN PURGE BINARY LOGS BEFORE NOW(); END IF;
END$$

-- An employee's clock-in/out entries of a period, and the change of one entry's code.
CREATE PROCEDURE pl_PodigniViIzlRab(IN p_Sifra_Rab varchar(10), IN p_Datum_Od datetime, IN p_Datum_Do datetime)
  SELECT Datum, Kod FROM VlIzlRab
  WHERE Sifra_Rab = p_Sifra_Rab AND Datum >= DATE(p_Datum_Od) AND Datum < DATE(p_Datum_Do) + INTERVAL 1 DAY
  ORDER BY Datum$$
CREATE PROCEDURE pl_IzmeniVlIzlRab(IN p_Sifra_Rab varchar(10), IN p_Datum datetime, IN p_Kod varchar(1))
  UPDATE VlIzlRab SET Kod = p_Kod WHERE Sifra_Rab = p_Sifra_Rab AND Datum = p_Datum$$
