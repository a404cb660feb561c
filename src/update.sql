-- The list of files that the program downloads: name (column 0), URL (column 2), etat, type.
CREATE DATABASE IF NOT EXISTS `update`;
CREATE TABLE IF NOT EXISTS `update`.dramevel (
  nom VARCHAR(255) NOT NULL PRIMARY KEY,
  description VARCHAR(255) NOT NULL DEFAULT '',
  url VARCHAR(1024) NOT NULL,
  etat INT NOT NULL DEFAULT 1,
  type VARCHAR(32) NOT NULL DEFAULT 'update'
);
