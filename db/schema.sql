-- The database of the application: one definition of each table for all modules.
-- Applied by start.sh to a new database. The server runs with sql_mode ORACLE, which answers
-- the NVL, DECODE, TO_CHAR, SYSDATE and || of the SQL that the pages build.

-- TO_DATE(text, Oracle format) is not in MariaDB: it is defined here on STR_TO_DATE.
SET sql_mode = '';
DROP FUNCTION IF EXISTS TO_DATE;
DELIMITER //
CREATE FUNCTION TO_DATE(p_text VARCHAR(64), p_format VARCHAR(64)) RETURNS DATETIME DETERMINISTIC
BEGIN
  DECLARE f VARCHAR(128) DEFAULT UPPER(p_format);
  SET f = REPLACE(f, 'YYYY', '%Y');
  SET f = REPLACE(f, 'MON', '%b');
  SET f = REPLACE(f, 'MM', '%m');
  SET f = REPLACE(f, 'DD', '%d');
  SET f = REPLACE(f, 'HH24', '%H');
  SET f = REPLACE(f, 'HH12', '%h');
  SET f = REPLACE(f, 'HH', '%h');
  SET f = REPLACE(f, 'MI', '%i');
  SET f = REPLACE(f, 'SS', '%s');
  SET f = REPLACE(f, 'AM', '%p');
  SET f = REPLACE(f, 'PM', '%p');
  RETURN STR_TO_DATE(p_text, f);
END //
DELIMITER ;
SET sql_mode = 'ORACLE';

-- The hospital's settings (SettingsBLL.GetHospitalSettings): a column for each setting that
-- the pages read. AppointmentMode: 0 slot based, 1 token, 2 schedule, 3 session based.
CREATE TABLE HOSPITAL_SETTINGS (
  HS_SLNO INT NOT NULL PRIMARY KEY,
  AppointmentMode INT NOT NULL DEFAULT 0,
  CentralHospital TINYINT(1) NOT NULL DEFAULT 0,
  DefaultUnitOfTemp VARCHAR(10) NOT NULL DEFAULT 'F',
  DichargeHours INT NOT NULL DEFAULT 0,
  Docwisepatremarks CHAR(1) NOT NULL DEFAULT 'N',
  FtpImagePath VARCHAR(250) NOT NULL DEFAULT '',
  FtpPassword VARCHAR(100) NOT NULL DEFAULT '',
  FtpUserName VARCHAR(100) NOT NULL DEFAULT '',
  HideDrHomePageData CHAR(1) NOT NULL DEFAULT 'N',
  HospitalDecimal INT NOT NULL DEFAULT 2,
  Pharmacywisemedicine TINYINT(1) NOT NULL DEFAULT 0,
  ShowAdmitDateInList CHAR(1) NOT NULL DEFAULT 'N',
  ShowNSIplist CHAR(1) NOT NULL DEFAULT 'N',
  ShowPatientTypeInList CHAR(1) NOT NULL DEFAULT 'N',
  TimeformatCAS VARCHAR(20) NOT NULL DEFAULT 'hh:mm tt',
  WebImagePath VARCHAR(250) NOT NULL DEFAULT ''
);
INSERT INTO HOSPITAL_SETTINGS (HS_SLNO) VALUES (1);
