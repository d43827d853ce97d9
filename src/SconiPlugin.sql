-- Server-Datenbank SconiPlugin.mdb (eine SQLite-Datei): Tabellen und Spalten, die das Plug-in liest.
-- tbl_Einstellungen: 1 Bild für Aktoren ohne Bild, 2 Pfad des Sendeprogramms, 4 Sortierung der Aktoren (0-5), 9 Sprache
CREATE TABLE tbl_Einstellungen (ID INTEGER PRIMARY KEY, Wert TEXT);
INSERT INTO tbl_Einstellungen VALUES (1, 'nopic.png'), (2, 'SconiCenter.exe'), (4, '1'), (9, 'German');

-- Die Spalten 0-11 in der Reihenfolge, in der GUISconi.FülleAktorenListe sie liest.
CREATE TABLE tbl_Aktoren (ID INTEGER PRIMARY KEY, Aktorenname TEXT, Priorität INTEGER, Entfernung INTEGER,
  Aktorbeschreibung TEXT, CodeOn TEXT, CodeOff TEXT, CodeDimm TEXT, Dimmbar BOOLEAN, DimmAnzahl INTEGER, Aktorbild TEXT, Raum TEXT);

CREATE TABLE tbl_Ambiente (ID INTEGER PRIMARY KEY, Ambientename TEXT);
-- AktionsArt: 1 Programmdatei starten, 2 Sconi-Signal, 3 Pause, 4 Fernbedienungs-Emulation; ProgressTick: Wartezeit danach in ms
CREATE TABLE tbl_AmbAktionen (ID INTEGER PRIMARY KEY, AmbienteID INTEGER, AmbAction TEXT, AktionsArt INTEGER, ProgressTick INTEGER);

-- Die Spalten folgen den Eigenschaften von TimeWatch.
CREATE TABLE tbl_Timer (ID INTEGER PRIMARY KEY, StartTime DATETIME, EndTime DATETIME, StartSignal TEXT, StartSignalAnz INTEGER,
  EndSignal TEXT, EndSignalAnz INTEGER, Repeat BOOLEAN);
