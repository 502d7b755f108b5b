-- Tables of the SELVOLIO, ELOAKTE and KALENDER databases that VellaNor reads, in MariaDB form
-- (the service talks to them through stubs/SqlServer). Load with: mysql < selvolio_mariadb.sql
CREATE DATABASE IF NOT EXISTS SELVOLIO CHARACTER SET utf8mb4;
CREATE DATABASE IF NOT EXISTS raEloakte CHARACTER SET utf8mb4;
CREATE DATABASE IF NOT EXISTS raKalender CHARACTER SET utf8mb4;

USE SELVOLIO;

CREATE TABLE IF NOT EXISTS AKTEN (
  AKTNR        INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  GUIDAkte     VARCHAR(36)  NOT NULL,
  ANr          VARCHAR(50)  NOT NULL,
  Kurzbez      VARCHAR(100) NULL,
  AkteBez      VARCHAR(255) NULL,
  AnlageDatum  DATETIME     NULL,
  SBKurzel     VARCHAR(20)  NULL,
  Aktenzeichen VARCHAR(100) NULL,
  Bemerkung    TEXT         NULL,
  AkteGebiet   VARCHAR(20)  NULL,
  Mandant      VARCHAR(100) NULL,
  ArchiviertAm DATETIME     NULL
);

CREATE TABLE IF NOT EXISTS BEAKTE (
  Aktnr        INT NOT NULL PRIMARY KEY,
  SafeId       VARCHAR(100) NULL
);

CREATE OR REPLACE VIEW VBAKTEN AS SELECT * FROM AKTEN;
