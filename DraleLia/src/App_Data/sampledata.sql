-- Sample data for trying the admin pages and the report designers (applied to a new database).
INSERT INTO optionen (optionnr, Inhalt) VALUES (2, N'Parcours Nord');
INSERT INTO optionen (optionnr, Inhalt) VALUES (3, N'Wer rastet, der rostet.');
INSERT INTO web_abfragen (Bezeichnung, Abfrage) VALUES (N'Aktivierungen', N'SELECT Projectname, Entrykey, Tries FROM tblWASActivation');
INSERT INTO web_abfragen (Bezeichnung, Abfrage) VALUES (N'Optionen', N'SELECT optionnr, Inhalt FROM optionen');
INSERT INTO web_abfragen (Bezeichnung, Abfrage) VALUES (N'Berichte', N'SELECT id, Bezeichnung, SQLType, Reportdatei FROM web_report');
INSERT INTO web_report (Bezeichnung, Parent, Folder) VALUES (N'Lizenzen', NULL, 1);
INSERT INTO web_report (Bezeichnung, Parent, Folder, SQL, SQLType, Reportdatei, Dokumentnr) VALUES (N'Aktivierungen', 1, 0, N'tblWASActivation', N'', N'Aktivierungen.frx', -1);
INSERT INTO web_report (Bezeichnung, Parent, Folder, SQL, SQLType, Reportdatei, Dokumentnr) VALUES (N'Anfragen', 1, 0, N'SELECT Projectname, TheKey, Result FROM tblWASRequest', N'SQL', N'Anfragen.frx', -1);
INSERT INTO web_report (Bezeichnung, Parent, Folder) VALUES (N'Archiv', 1, 1);
GO
-- the stored procedure of the desktop report "Optionen"; the SQL Server stand-in runs a procedure as the view of its name
CREATE VIEW spOptionen AS SELECT optionnr, Inhalt FROM optionen
GO
