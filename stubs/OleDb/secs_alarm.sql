-- Schema of the GEM service's alarm table in C:\QGEMService\GEM.mdb, as an SQLite file for the
-- OleDb stand-in (OleDb.cs). Access Yes/No columns are BOOLEAN here (SQLite stores TRUE/FALSE as 1/0).
-- Load: sqlite3 $CDRIVE_ROOT/QGEMService/GEM.mdb < stubs/OleDb/secs_alarm.sql
CREATE TABLE IF NOT EXISTS secs_alarm (
  alm_id INTEGER NOT NULL,
  alm_name TEXT,
  alm_group TEXT,
  alm_text TEXT,
  alm_enable BOOLEAN,
  alm_set_ceid INTEGER,
  alm_clr_ceid INTEGER,
  alm_set BOOLEAN
);
