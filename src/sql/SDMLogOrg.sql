-- SDMLogOrg.mdb, the template of a new log database (resource DockingE2.SDMLogOrg.mdb), for the Jet
-- provider's stand-in (stubs/OleDb). The build makes the SQLite file from this text with sqlite3.
-- CreateConfigDb and CreateLoggerDb add the other tables; T_LOG_HEAD is only updated by SetTrailer.
PRAGMA journal_mode = WAL;
CREATE TABLE T_LOG_HEAD (ID INT, SERIAL_NO VARCHAR(20), SENSOR_NO INT, SAM_ID VARCHAR(40), SAM_COUNT INT,
  AVGVAL FLOAT, MINVAL FLOAT, MAXVAL FLOAT, MINDATE DATE, MAXDATE DATE, SAM_CLOSE DATE);
