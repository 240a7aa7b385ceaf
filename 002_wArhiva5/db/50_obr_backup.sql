DELIMITER $$
-- Backup of the database (ObrBackupBaza): every table of database @Baza is written with
-- SELECT ... INTO OUTFILE into folder @Pateka of the database server, one file
-- <Baza>_<yyyyMMdd_HHmmss>_<table>.txt each (tab-separated, \N = NULL; LOAD DATA INFILE reads it
-- back into the tables that 01_schema.sql creates). Returns the files written.
CREATE PROCEDURE arh_BackupBaza(IN p_Baza varchar(64), IN p_Pateka varchar(255))
BEGIN
  DECLARE v_Tabela varchar(64);
  DECLARE v_Kraj int DEFAULT 0;
  DECLARE c CURSOR FOR SELECT TABLE_NAME FROM information_schema.TABLES
    WHERE TABLE_SCHEMA = p_Baza AND TABLE_TYPE = 'BASE TABLE' ORDER BY TABLE_NAME;
  DECLARE CONTINUE HANDLER FOR NOT FOUND SET v_Kraj = 1;
  IF IFNULL(p_Pateka, '') = '' THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'Nema papka za bekap', MYSQL_ERRNO = 50000;
  END IF;
  IF NOT EXISTS (SELECT 1 FROM information_schema.SCHEMATA WHERE SCHEMA_NAME = p_Baza) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'Nepostoecka baza', MYSQL_ERRNO = 50000;
  END IF;
  CREATE OR REPLACE TEMPORARY TABLE arh_BackupFajlovi (Fajl varchar(400));
  SET @arh_vreme = DATE_FORMAT(NOW(), '%Y%m%d_%H%i%s');
  OPEN c;
  citaj: LOOP
    FETCH c INTO v_Tabela;
    IF v_Kraj THEN LEAVE citaj; END IF;
    SET @arh_fajl = CONCAT(TRIM(TRAILING '/' FROM p_Pateka), '/', p_Baza, '_', @arh_vreme, '_', v_Tabela, '.txt');
    EXECUTE IMMEDIATE CONCAT('SELECT * INTO OUTFILE ', QUOTE(@arh_fajl), ' FROM `', p_Baza, '`.`', v_Tabela, '`');
    INSERT INTO arh_BackupFajlovi VALUES (@arh_fajl);
  END LOOP;
  CLOSE c;
  SELECT Fajl FROM arh_BackupFajlovi;
  DROP TEMPORARY TABLE arh_BackupFajlovi;
END$$
