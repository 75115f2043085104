-- Stand-in of the master PC's MySQL database of the point-of-sale program: only the tables and columns that
-- DownloadPIC reads, a user, and rows covering the forms of `nom` that it splits (on |, \ and :).
CREATE DATABASE IF NOT EXISTS master;
USE master;
DROP TABLE IF EXISTS treeview, stock;
CREATE TABLE treeview (nom VARCHAR(255) NOT NULL, idshop INT NOT NULL);
CREATE TABLE stock (MSGlist VARCHAR(255) NOT NULL, idshop INT NOT NULL);
INSERT INTO treeview VALUES
  ('Pizza', 1), ('Menu\\Drinks', 1), ('Menu\\Drinks\\Cola', 1), ('Dessert|3', 1), ('Formula:Pizza', 1), ('Other', 2);
INSERT INTO stock VALUES ('promo.txt', 1), ('promo.txt', 1), ('', 1), ('hello.txt', 1), ('other.txt', 2);
CREATE USER IF NOT EXISTS 'master'@'localhost' IDENTIFIED BY 'master';
GRANT SELECT ON master.* TO 'master'@'localhost';
