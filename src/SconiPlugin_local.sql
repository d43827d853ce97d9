-- Lokale Datenbank SconiPlugin_local.mdb (eine SQLite-Datei): Tabellen und Spalten, die das Plug-in liest.
-- tbl_Einstellungen: 1 "True" wenn dieser Rechner der Server ist, 2 Name des Servers, 3 MAC des Servers,
-- 4 TCP-Port des Servers, 5 Broadcast-Adresse für Wake-on-LAN, 6 "True" um den Server zu wecken, 7 Breitengrad, 8 Längengrad
CREATE TABLE tbl_Einstellungen (ID INTEGER PRIMARY KEY, Wert TEXT);
INSERT INTO tbl_Einstellungen VALUES (1, 'True'), (2, 'localhost'), (3, '000000000000'), (4, '8000'), (5, '255.255.255.255'), (6, 'True'), (7, '52'), (8, '13');

-- Bedingungsart: 1 Sonnenzeiten, 2 Datei existiert, 3 zwischen zwei Zeiten, 4 Prozess läuft
CREATE TABLE tbl_Bedingungen (ID INTEGER PRIMARY KEY, AktionID INTEGER, Aktive BOOLEAN, Bedingungsart INTEGER, Bed_Text1 TEXT, Bed_Text2 TEXT);

-- Parameter.CheckWindows liest nach Position: 3/4 Aktor beim Betreten/Verlassen, 7 Anzahl, 8/9 Signal beim Betreten/Verlassen.
CREATE TABLE tbl_MPActions (ID INTEGER PRIMARY KEY, MP_id INTEGER, Fenstername TEXT, AktorEin TEXT, AktorAus TEXT,
  AktorID_Ein INTEGER, AktorID_Aus INTEGER, Anzahl INTEGER, SignalEin TEXT, SignalAus TEXT);

-- Translate.c liest die Zeilen nach Position: Zeilen 0 bis 259, ungenutzte leer.
CREATE TABLE tbl_Translate (ID INTEGER PRIMARY KEY, German TEXT, English TEXT);
WITH RECURSIVE Zeile(i) AS (SELECT 0 UNION ALL SELECT i + 1 FROM Zeile WHERE i < 259)
INSERT INTO tbl_Translate SELECT i, '', '' FROM Zeile;
REPLACE INTO tbl_Translate VALUES
  (20, 'Name', 'Name'),
  (22, 'Priorität', 'Priority'),
  (23, 'Entfernung in Metern', 'Distance in metres'),
  (145, 'Sekunden', 'seconds'),
  (252, 'Start- und Endzeit sind gleich, Timer nicht gestartet:', 'Start and end time are the same, timer not started:'),
  (253, 'Die Endzeit ist schon vorbei, Timer nicht gestartet:', 'The end time has already passed, timer not started:'),
  (254, 'Sende Startsignal von Timer', 'Sending start signal of timer'),
  (255, 'gestartet um', 'started at'),
  (256, 'Dauer', 'duration'),
  (257, 'abgebrochen um', 'aborted at'),
  (258, 'Sende Endsignal von Timer', 'Sending end signal of timer'),
  (259, 'beendet um', 'finished at');
