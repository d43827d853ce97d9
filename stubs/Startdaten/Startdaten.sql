-- The start's own rows (not part of the plug-in): three actors, one dimmable, one with a picture file
-- that exists, and the sending program's stand-in. Run on daten/SconiPlugin.mdb from the repository root.
ATTACH 'daten/SconiPlugin_local.mdb' AS lokal;
UPDATE tbl_Einstellungen SET Wert = 'stubs/Programme/sconisender' WHERE ID = 2;
INSERT INTO tbl_Aktoren VALUES
  (1, 'Stehlampe', 2, 4, 'Stehlampe neben dem Sofa', 'A1ein', 'A1aus', 'A1dimm', TRUE, 3, 'stubs/Startdaten/Stehlampe.png', 'Wohnzimmer'),
  (2, 'Radio', 1, 9, 'Radio auf dem Küchenregal', 'B2ein', 'B2aus', '', FALSE, 1, '', 'Küche'),
  (3, 'Heizung', 3, 6, 'Heizung unter dem Fenster', 'C3ein', 'C3aus', '', FALSE, 1, 'fehlt.png', 'Nicht zugeordnet');
UPDATE lokal.tbl_Einstellungen SET Wert = '127.0.0.1' WHERE ID IN (2, 5);
-- Window 6, one of the host's own: entering it switches the radio on, leaving it switches it off.
INSERT INTO lokal.tbl_MPActions VALUES (1, 6, 'Musik', 'Radio', 'Radio', 2, 2, 1, 'B2ein', 'B2aus');
-- Two scenes; the first shows every kind of action (2 signal, 3 pause, 4 remote emulation, 1 program file).
INSERT INTO tbl_Ambiente VALUES (1, 'Fernsehabend'), (2, 'Gute Nacht');
INSERT INTO tbl_AmbAktionen VALUES
  (1, 1, 'A1dimm', 2, 300), (2, 1, 'Pause', 3, 1000), (3, 1, 'TV-ein', 4, 300), (4, 1, 'stubs/Programme/notepad.exe', 1, 300),
  (5, 2, 'A1aus', 2, 300), (6, 2, 'B2aus', 2, 300), (7, 2, 'C3aus', 2, 300);
-- Timer 1 runs for two minutes from the start; timer 2 ended an hour before it.
INSERT INTO tbl_Timer VALUES
  (1, datetime('now', 'localtime'), datetime('now', 'localtime', '+2 minutes'), 'A1ein', 1, 'A1aus', 1, FALSE),
  (2, datetime('now', 'localtime', '-2 hours'), datetime('now', 'localtime', '-1 hours'), 'B2ein', 1, 'B2aus', 1, FALSE);
