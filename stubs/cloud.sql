-- Stand-in of the cloud update server's MySQL database (the host named in ConnexionSql can't be had here):
-- the tables that Lecture reads, a read-only user and a few rows whose URLs point at the local web server
-- of the README (a folder served as http://localhost/pic/).
CREATE DATABASE IF NOT EXISTS `update`;
USE `update`;
DROP TABLE IF EXISTS restoconcept, retailconcept, restoconcept_be;
CREATE TABLE restoconcept (fichier VARCHAR(255) NOT NULL, version VARCHAR(32) NOT NULL, url VARCHAR(512) NOT NULL, etat INT NOT NULL, type VARCHAR(32) NOT NULL);
CREATE TABLE retailconcept LIKE restoconcept;
CREATE TABLE restoconcept_be LIKE restoconcept;
INSERT INTO restoconcept VALUES
  ('RestoConcept.exe', '2', 'http://localhost/pic/RestoConcept.exe', 1, 'update'),
  ('FR.ini', '2', 'http://localhost/pic/FR.ini', 1, 'setup'),
  ('old.dll', '1', 'http://localhost/pic/old.dll', 0, 'update');
INSERT INTO retailconcept VALUES
  ('RetailConcept.exe', '2', 'http://localhost/pic/RetailConcept.exe', 1, 'update'),
  ('EN.ini', '2', 'http://localhost/pic/EN.ini', 1, 'setup'),
  ('old.dll', '1', 'http://localhost/pic/old.dll', 0, 'update');
INSERT INTO restoconcept_be VALUES
  ('tpe.exe', '2', 'http://localhost/pic/tpe.exe', 1, 'update'),
  ('BE.ini', '2', 'http://localhost/pic/BE.ini', 1, 'setup'),
  ('old.dll', '1', 'http://localhost/pic/old.dll', 0, 'update');
CREATE USER IF NOT EXISTS 'reader'@'localhost' IDENTIFIED BY 'reader';
GRANT SELECT ON `update`.* TO 'reader'@'localhost';
