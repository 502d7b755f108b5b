-- The database that 024 DocStoreMigrator logs in to (Program.vb: SetLocalDB(<UserDB>, <Port>, "itscom", "itscom", "itscom.local")),
-- with the tables and columns that the SQL of its run names: the log-in (020 IPA_API.vb Authenticate), the document count
-- (IPA_API.19 GetAllDocsOfAccount), the account's key (IPA_API.45 CreateFixKey) and the migration (IPA_API.25
-- ConvertLocalFilesToDBwithoutVersions, ConvertLocalVersionsToDBVersions). The account itscom/itscom is made by .ci/run.
-- Load: mysql < 024_My/sql/itscom_schema.sql
CREATE DATABASE IF NOT EXISTS `itscom.local` CHARACTER SET utf8mb4;
USE `itscom.local`;

CREATE TABLE IF NOT EXISTS accounts (id INT AUTO_INCREMENT PRIMARY KEY, accountname VARCHAR(255) NOT NULL, password VARCHAR(255) NOT NULL);
CREATE TABLE IF NOT EXISTS partner (id INT AUTO_INCREMENT PRIMARY KEY, accountid INT NOT NULL, passphrase VARCHAR(255) NULL);
CREATE TABLE IF NOT EXISTS _Docs (ID INT AUTO_INCREMENT PRIMARY KEY, Account INT NOT NULL, status INT NOT NULL DEFAULT 0);

-- the file DocStore's documents and versions (blob_path NULL: not yet in the database) and the database copies the migration writes
CREATE TABLE IF NOT EXISTS document (
  id INT AUTO_INCREMENT PRIMARY KEY, account_id INT NOT NULL, blob_path VARCHAR(1024) NULL,
  blob_data LONGTEXT NULL, thumbnail LONGTEXT NULL, blob_length BIGINT NULL, storage_account DATETIME NULL
);
CREATE TABLE IF NOT EXISTS document_version (
  id INT AUTO_INCREMENT PRIMARY KEY, document_id INT NULL, account_id INT NOT NULL, blob_path VARCHAR(1024) NULL,
  blob_data LONGTEXT NULL, thumbnail LONGTEXT NULL, blob_length BIGINT NULL, storage_account DATETIME NULL
);
-- the conversion history that the migration appends to
CREATE TABLE IF NOT EXISTS version (
  id INT AUTO_INCREMENT PRIMARY KEY, account_id INT NOT NULL, related_dms_document INT NULL, related_dms_version INT NULL,
  blob_path VARCHAR(1024) NULL, Download_File_History LONGTEXT NULL
);
