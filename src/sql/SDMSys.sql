-- SDMSys.mdb, the system database beside the exe, for the Jet provider's stand-in (stubs/OleDb).
-- The build makes the SQLite file from this text with sqlite3. Main creates M_CRADLE and M_STDGAS.
PRAGMA journal_mode = WAL;
-- Rights and settings read by Main and Setting; WriteSetting updates the seeded rows.
CREATE TABLE M_RIGHTUSE ([OBJECT] VARCHAR(50), ADMIN VARCHAR(255));
INSERT INTO M_RIGHTUSE ([OBJECT], ADMIN) VALUES ('Password', '');
INSERT INTO M_RIGHTUSE ([OBJECT], ADMIN) VALUES ('CanDeviceParameterSetting', '-1');
INSERT INTO M_RIGHTUSE ([OBJECT], ADMIN) VALUES ('CanDeviceSensorSetting', '-1');
INSERT INTO M_RIGHTUSE ([OBJECT], ADMIN) VALUES ('CanCalibration', '-1');
INSERT INTO M_RIGHTUSE ([OBJECT], ADMIN) VALUES ('CanBumpTest', '-1');
INSERT INTO M_RIGHTUSE ([OBJECT], ADMIN) VALUES ('VisiblePowerEvent', '0');
-- Gas cylinders; Main's own DDL (mdlCalibrationStation) as the stand-in translates it.
CREATE TABLE T_CYLINDER (CYLINDERNO INT CONSTRAINT CYLINDERNO PRIMARY KEY, LOTNO VARCHAR(20), EXPIRATION DATE,
  NAME VARCHAR(128), ACTIVE YESNO, EXTENT VARCHAR(128));
