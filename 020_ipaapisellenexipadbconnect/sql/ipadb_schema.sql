-- IPA_API (part 020) database for MariaDB/MySQL: the tables that 020's MySQL-shaped and dialect-neutral SQL reads and writes,
-- with the columns that SQL names. Load: mysql < 020_ipaapisellenexipadbconnect/sql/ipadb_schema.sql
-- Tables are named as the SQL spells them. Where the fragments spell one table several ways (Users/USERS/users,
-- rooms/ROOMS/Rooms, boxes/BOXES, Doc/doc) each spelling is created with the same columns; a statement that mixes two
-- spellings (CreateBox: INSERT INTO BOXES (Boxes.x, boxes.y), AuthAsUser: FROM USERS ... Users.Branch) runs only on a server
-- with lower_case_table_names=1 (the Windows default), where the spellings are one table.
-- Members whose SQL is T-SQL, PostgreSQL or hidden are listed in the README.
CREATE DATABASE IF NOT EXISTS ipadb CHARACTER SET utf8mb4;
USE ipadb;

-- accounts and log-in (IPA_API.vb, .44)
CREATE TABLE IF NOT EXISTS accounts (
  id INT AUTO_INCREMENT PRIMARY KEY,
  accountname VARCHAR(255) NOT NULL,
  accountmail VARCHAR(255) NULL,
  password VARCHAR(255) NOT NULL,
  max_server INT NOT NULL DEFAULT 0,
  max_clients INT NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS Tokens (id INT AUTO_INCREMENT PRIMARY KEY, accountid INT NOT NULL, token VARCHAR(255) NULL);
CREATE TABLE IF NOT EXISTS pagesforppts (id INT AUTO_INCREMENT PRIMARY KEY, accountid INT NOT NULL);
CREATE TABLE IF NOT EXISTS c2pdfkonfigs (id INT AUTO_INCREMENT PRIMARY KEY, accountid INT NOT NULL);
CREATE TABLE IF NOT EXISTS templates (id INT AUTO_INCREMENT PRIMARY KEY, accountid INT NOT NULL);
CREATE TABLE IF NOT EXISTS docs (
  id INT AUTO_INCREMENT PRIMARY KEY, accountid INT NOT NULL, deleted INT NOT NULL DEFAULT 0, webaddress VARCHAR(1024) NULL
);

-- users (ipa_api.3 Users/USERS, .41 Users.pk_ID, IPA_API.vb users)
CREATE TABLE IF NOT EXISTS Users (
  Usercode INT AUTO_INCREMENT PRIMARY KEY,
  pk_ID INT AS (Usercode) VIRTUAL,
  accountid INT NULL,
  Username VARCHAR(255) NOT NULL,
  Email VARCHAR(255) NULL,
  Branch VARCHAR(64) NULL,
  Password VARCHAR(255) NULL,
  Status INT NULL,
  Awayuntil DATETIME NULL
);
CREATE TABLE IF NOT EXISTS USERS (
  Usercode INT AUTO_INCREMENT PRIMARY KEY,
  pk_ID INT AS (Usercode) VIRTUAL,
  accountid INT NULL,
  Username VARCHAR(255) NOT NULL,
  Email VARCHAR(255) NULL,
  Branch VARCHAR(64) NULL,
  Password VARCHAR(255) NULL,
  Status INT NULL,
  Awayuntil DATETIME NULL
);
CREATE TABLE IF NOT EXISTS users (
  Usercode INT AUTO_INCREMENT PRIMARY KEY,
  pk_ID INT AS (Usercode) VIRTUAL,
  accountid INT NULL,
  Username VARCHAR(255) NOT NULL,
  Email VARCHAR(255) NULL,
  Branch VARCHAR(64) NULL,
  Password VARCHAR(255) NULL,
  Status INT NULL,
  Awayuntil DATETIME NULL
);
CREATE TABLE IF NOT EXISTS Connected_User (UserID INT NOT NULL, AccountID VARCHAR(64) NOT NULL);
CREATE TABLE IF NOT EXISTS Admintokens (
  AdmintokenID INT AUTO_INCREMENT PRIMARY KEY, Token VARCHAR(255) NOT NULL, UserID VARCHAR(64) NULL, AccountID INT NOT NULL
);
CREATE TABLE IF NOT EXISTS UserAccounts (UserCode INT NOT NULL, AccountCode INT NOT NULL);
CREATE TABLE IF NOT EXISTS ADMINACCOUNTS (AccountCode INT NOT NULL, AdminCode INT NOT NULL, AccountName VARCHAR(255) NULL);
CREATE TABLE IF NOT EXISTS LastSeen (fk_UserID INT NOT NULL, fk_AccountID INT NOT NULL, Timestamp DATETIME NOT NULL);

-- boxes (ipa_api.3 BOXES, .27 boxes, IPA_API.vb) and the box list of .5 (ipa_boxes, VI_boxes)
CREATE TABLE IF NOT EXISTS boxes (
  id INT AUTO_INCREMENT PRIMARY KEY, accountid INT NULL, userid INT NULL,
  Boxname VARCHAR(255) NULL, Inputpath VARCHAR(1024) NULL, outputpath VARCHAR(1024) NULL, Branch VARCHAR(64) NULL,
  view VARCHAR(5) NULL, changeMeta VARCHAR(5) NULL, editDoc VARCHAR(5) NULL, sendDoc VARCHAR(5) NULL,
  changeDoctype VARCHAR(5) NULL, createWF VARCHAR(5) NULL, MailAccount INT NULL
);
CREATE TABLE IF NOT EXISTS BOXES (
  id INT AUTO_INCREMENT PRIMARY KEY, accountid INT NULL, userid INT NULL,
  Boxname VARCHAR(255) NULL, Inputpath VARCHAR(1024) NULL, outputpath VARCHAR(1024) NULL, Branch VARCHAR(64) NULL,
  view VARCHAR(5) NULL, changeMeta VARCHAR(5) NULL, editDoc VARCHAR(5) NULL, sendDoc VARCHAR(5) NULL,
  changeDoctype VARCHAR(5) NULL, createWF VARCHAR(5) NULL, MailAccount INT NULL
);
CREATE TABLE IF NOT EXISTS ipa_boxes (
  box_id INT AUTO_INCREMENT PRIMARY KEY, account_id INT NOT NULL, user_id INT NULL, pinned_file INT NOT NULL DEFAULT 0,
  box_name VARCHAR(255) NULL, inputpath VARCHAR(1024) NULL, outputpath VARCHAR(1024) NULL,
  view INT NOT NULL DEFAULT 0, changeMeta INT NOT NULL DEFAULT 0, edit_doc INT NOT NULL DEFAULT 0, send_doc INT NOT NULL DEFAULT 0,
  change_doctyp INT NOT NULL DEFAULT 0, create_workflow INT NOT NULL DEFAULT 0
);
CREATE OR REPLACE VIEW VI_boxes AS
  SELECT box_id AS ID, account_id AS account_ext, user_id AS user_ext, pinned_file FROM ipa_boxes;
CREATE TABLE IF NOT EXISTS ipa_BoxContent (ext_doc INT NOT NULL, box_id INT NOT NULL, account_id INT NOT NULL, layer_type_id INT NOT NULL DEFAULT 0);
CREATE TABLE IF NOT EXISTS ipa_favorites (docID INT NOT NULL, userID INT NOT NULL, accountID INT NULL);
CREATE TABLE IF NOT EXISTS ipa_rootfolder (account_id INT NOT NULL, rootpath VARCHAR(1024) NULL);
CREATE TABLE IF NOT EXISTS ipa_users (id INT AUTO_INCREMENT PRIMARY KEY, accountid INT NOT NULL, loginname VARCHAR(255) NULL, email VARCHAR(255) NULL, resetpw INT NOT NULL DEFAULT 0);
CREATE TABLE IF NOT EXISTS ipa_rooms (room_id INT AUTO_INCREMENT PRIMARY KEY, account_id INT NOT NULL, room_name VARCHAR(255) NULL);

-- rooms (.6 rooms: ID, roomname first for SELECT *; ipa_api.3 ROOMS; .41 Rooms; .27 rooms)
CREATE TABLE IF NOT EXISTS rooms (
  ID INT AUTO_INCREMENT PRIMARY KEY,
  roomname VARCHAR(255) NULL,
  pk_ID INT AS (ID) VIRTUAL,
  accountsID INT NULL, accountid INT NULL, fk_AccountID INT NULL, Branch VARCHAR(64) NULL,
  todelete INT NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS ROOMS (
  ID INT AUTO_INCREMENT PRIMARY KEY,
  roomname VARCHAR(255) NULL,
  pk_ID INT AS (ID) VIRTUAL,
  accountsID INT NULL, accountid INT NULL, fk_AccountID INT NULL, Branch VARCHAR(64) NULL,
  todelete INT NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS Rooms (
  ID INT AUTO_INCREMENT PRIMARY KEY,
  roomname VARCHAR(255) NULL,
  pk_ID INT AS (ID) VIRTUAL,
  accountsID INT NULL, accountid INT NULL, fk_AccountID INT NULL, Branch VARCHAR(64) NULL,
  todelete INT NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS userrooms (userid INT NOT NULL, roomid INT NOT NULL, accountsID INT NULL);
CREATE TABLE IF NOT EXISTS ViewObjects (
  pk_ID INT AUTO_INCREMENT PRIMARY KEY, ImageID INT NULL, Name VARCHAR(255) NULL, timestamp DATETIME NULL, fk_RoomID INT NULL, fk_AcountID INT NOT NULL
);

-- documents: file docstore (.16 Account, Doc/doc, doctext, histDoc), locks (.41), binds (.44), commentary and case files (.27, .28)
CREATE TABLE IF NOT EXISTS Account (ID INT PRIMARY KEY, usercode VARCHAR(64) NOT NULL DEFAULT '0', maxdocfolder INT NOT NULL DEFAULT 0, maxindocfolder VARCHAR(1024) NULL);
CREATE TABLE IF NOT EXISTS Doc (
  ID INT AUTO_INCREMENT PRIMARY KEY, accountID INT NOT NULL, originalname VARCHAR(1024) NULL, insertdate DATETIME NULL, status INT NULL,
  md5 VARCHAR(64) NULL, isinbox INT NULL, isinroom INT NULL, isinworkflow VARCHAR(64) NULL DEFAULT '0', doctypesID INT NULL, usercode VARCHAR(64) NULL,
  filename VARCHAR(255) NULL, encryptedfilename VARCHAR(255) NULL
);
CREATE TABLE IF NOT EXISTS doc (
  ID INT AUTO_INCREMENT PRIMARY KEY, accountID INT NOT NULL, originalname VARCHAR(1024) NULL, insertdate DATETIME NULL, status INT NULL,
  md5 VARCHAR(64) NULL, isinbox INT NULL, isinroom INT NULL, isinworkflow VARCHAR(64) NULL DEFAULT '0', doctypesID INT NULL, usercode VARCHAR(64) NULL,
  filename VARCHAR(255) NULL, encryptedfilename VARCHAR(255) NULL
);
CREATE TABLE IF NOT EXISTS _Docs (ID INT AUTO_INCREMENT PRIMARY KEY, Account INT NOT NULL, originalname VARCHAR(1024) NULL, createdate DATETIME NULL, status INT NOT NULL DEFAULT 0);
-- the documents that GetDocInfo (IPA_API.6) and VI_documents read are the rows of doc, which AddFileToDocStore and the status writers
-- (EditDoc, MoveDocTo*) write: the docstore folder (usercode), file and thumbnail names stand for the subfolder and paths
CREATE OR REPLACE VIEW documents AS
  SELECT ID, accountID AS accountsID, originalname, insertdate AS createdate, status, md5 AS createhash, isinbox, isinworkflow AS IsInWorkflow,
  doctypesID AS IsInDocTypes, usercode AS inSubfolder, filename AS dropboxpath, encryptedfilename AS thumbnailpath, isinroom, NULL AS IsInViewDataset FROM doc;
-- the documents' status view that the status loops read (GetAllDocsWithStatus, IPA_API.5); documents hold no user
CREATE OR REPLACE VIEW VI_documents AS
  SELECT ID, status AS status_ext, accountsID AS account_ext, NULL AS user_ext FROM documents;
CREATE TABLE IF NOT EXISTS doctext (docID INT NOT NULL, text LONGTEXT NULL, headertext TEXT NULL);
CREATE TABLE IF NOT EXISTS histDoc (accountID INT NOT NULL, userID INT NULL, timestamp DATETIME NULL, editID INT NULL, additionalinfo TEXT NULL);
CREATE TABLE IF NOT EXISTS Documents_Locking (
  pk_ID INT AUTO_INCREMENT PRIMARY KEY, fk_DocumentID INT NULL, fk_DocID INT NULL, fk_UserID INT NULL, fk_AccountID INT NULL, Timestamp DATETIME NULL
);
CREATE TABLE IF NOT EXISTS metadata_de (
  ID INT AUTO_INCREMENT PRIMARY KEY, accountID INT NOT NULL, originalname VARCHAR(1024) NULL, createdate DATETIME NULL, status INT NULL,
  createhash VARCHAR(255) NULL, isInBox INT NULL, isInWorkflow INT NULL, doctypesID INT NULL, subfolder VARCHAR(255) NULL,
  path VARCHAR(1024) NULL, thumbnailpath VARCHAR(1024) NULL, isInRoom INT NULL
);
CREATE TABLE IF NOT EXISTS metadatata_binds (main_doc_ID INT NOT NULL, bind_doc_ID INT NOT NULL, accountID INT NOT NULL);
CREATE TABLE IF NOT EXISTS docs_commentary (id INT AUTO_INCREMENT PRIMARY KEY, accountId INT NOT NULL, docId INT NOT NULL, commentary TEXT NULL, userid INT NULL, timestamp DATETIME NULL);
CREATE TABLE IF NOT EXISTS docs_folder (
  id VARCHAR(36) PRIMARY KEY, accountid INT NULL, userid INT NULL, name VARCHAR(255) NULL, kommentar TEXT NULL, isinroom INT NULL, accessmode INT NULL, parentid VARCHAR(36) NULL
);
CREATE TABLE IF NOT EXISTS akten (
  ID INT AUTO_INCREMENT PRIMARY KEY, accountid INT NULL, OwnerID INT NULL, Name VARCHAR(255) NULL, Kommentar TEXT NULL,
  IsInRoom INT NULL, Access INT NULL, ParentID INT NULL
);
CREATE TABLE IF NOT EXISTS akten_users (ObjectID INT NOT NULL, UserID INT NOT NULL, AccountID INT NOT NULL);
CREATE TABLE IF NOT EXISTS akten_accounts (ObjectID INT NOT NULL, AccountID INT NOT NULL);

-- cloud docstore (.21)
CREATE TABLE IF NOT EXISTS cloud_doc_file (
  id INT AUTO_INCREMENT PRIMARY KEY, originalname VARCHAR(1024) NULL, scandate DATETIME NULL, md5 VARCHAR(64) NULL,
  box_id_link INT NULL, account_id_link INT NULL, doctype_id_link INT NULL, room_id_link INT NULL, processing_state INT NULL
);
CREATE TABLE IF NOT EXISTS cloud_doc_file_detail_text (id INT AUTO_INCREMENT PRIMARY KEY, detail_text LONGTEXT NULL, cloud_doc_file_detail_id_link INT NULL, account_id_link INT NULL);
CREATE TABLE IF NOT EXISTS cloud_doc_file_chunks_group (id INT AUTO_INCREMENT PRIMARY KEY, account_id_link INT NULL, cloud_doc_file_id_link INT NULL);
CREATE TABLE IF NOT EXISTS cloud_doc_file_chunk (
  id INT AUTO_INCREMENT PRIMARY KEY, bytes LONGTEXT NULL, thumbnailbytes LONGTEXT NULL, chunk_filesize BIGINT NULL,
  cloud_doc_file_id_link INT NULL, chunk_group_id_link INT NULL, chunk_order INT NULL
);

-- doc types and their metadata (.6 doctypes: ID, name, DeleteAfter first for SELECT *; .31 dbdoctypes_*, dbdocpool)
CREATE TABLE IF NOT EXISTS doctypes (
  ID INT AUTO_INCREMENT PRIMARY KEY, name VARCHAR(255) NULL, DeleteAfter VARCHAR(32) NULL,
  accountsID INT NULL, todelete INT NOT NULL DEFAULT 0, accountid INT NULL
);
CREATE TABLE IF NOT EXISTS dbdoctypes_metadata (
  ID INT AUTO_INCREMENT PRIMARY KEY, AccountID INT NOT NULL, Name VARCHAR(255) NULL, Datentyp INT NULL, Required INT NULL,
  Aktiv INT NULL, Runcode TEXT NULL, Digits INT NULL, CheckDuplicate INT NULL, NodeNameFromXML VARCHAR(255) NULL
);
CREATE TABLE IF NOT EXISTS dbdoctypes_deflink (DoctypeID INT NULL, MetadataID INT NOT NULL, DocId INT NULL, Value TEXT NULL);
CREATE TABLE IF NOT EXISTS dbdocpool (ID INT AUTO_INCREMENT PRIMARY KEY, AccountID INT NOT NULL);
CREATE TABLE IF NOT EXISTS dbdocumentdoctypelink (DocumentID INT NOT NULL, DoctypeID INT NULL);

-- search over the document tree (IPA_API_Worker)
CREATE TABLE IF NOT EXISTS LeafData (Id INT AUTO_INCREMENT PRIMARY KEY, UserId INT NOT NULL);
CREATE TABLE IF NOT EXISTS LeafPropertyLookup (LeafId INT NOT NULL, PropertyId INT NOT NULL, Value VARCHAR(1024) NULL);
CREATE TABLE IF NOT EXISTS TreeData (Id INT AUTO_INCREMENT PRIMARY KEY, AccountId INT NOT NULL);
CREATE TABLE IF NOT EXISTS DocTreeLookup (TreeId INT NOT NULL, LeafId INT NOT NULL, Filename VARCHAR(1024) NULL);
CREATE TABLE IF NOT EXISTS PropertyLookupTree (treeid INT NOT NULL, propertyid INT NOT NULL, value VARCHAR(1024) NULL);
CREATE TABLE IF NOT EXISTS Index_MetaData (Id INT NOT NULL, AccountId INT NOT NULL, StoragerFileName VARCHAR(1024) NULL, PrimaryColor VARCHAR(64) NULL, SecondaryColor VARCHAR(64) NULL);
CREATE TABLE IF NOT EXISTS AccountData (Id INT NOT NULL, IndexThumbnailPath VARCHAR(1024) NULL);

-- scan jobs: appointments and job files (.18), scan-job configuration (.8 reads 491 columns: ID, then the 490 columns .9 writes)
CREATE TABLE IF NOT EXISTS appointments (
  AppointmentsID INT AUTO_INCREMENT PRIMARY KEY, docid INT NULL, timestamp DATETIME NULL, wiederkehr INT NULL,
  grund TEXT NULL, kommentar TEXT NULL, userid INT NULL, AccountID INT NOT NULL
);
CREATE TABLE IF NOT EXISTS files_alt (
  ID INT AUTO_INCREMENT PRIMARY KEY, ConfigID INT NULL, OriginalFile VARCHAR(1024) NULL, Hash VARCHAR(255) NULL, Processname VARCHAR(255) NULL,
  ScanDateTime DATETIME NULL, Tries INT NOT NULL DEFAULT 0, NextTry DATETIME NULL, ReservedByServer VARCHAR(64) NOT NULL DEFAULT '-',
  Errors TEXT NULL, Status VARCHAR(32) NOT NULL DEFAULT 'new', Priority INT NOT NULL DEFAULT 0, AccountID INT NOT NULL
);
CREATE TABLE IF NOT EXISTS config (id INT AUTO_INCREMENT PRIMARY KEY, folder VARCHAR(1024) NULL, AccountID INT NOT NULL);
CREATE TABLE IF NOT EXISTS konfig_alt (
  ID INT AUTO_INCREMENT PRIMARY KEY,
  `_Id` TEXT NULL DEFAULT '',
  `Sleeptime` TEXT NULL DEFAULT '0',
  `IgnorePDFfinishedFlag` TEXT NULL DEFAULT '0',
  `NumbersFormater` TEXT NULL DEFAULT '0',
  `FolderToWatch` TEXT NULL DEFAULT '',
  `loglevel` TEXT NULL DEFAULT '',
  `fileFilterOCR` TEXT NULL DEFAULT '',
  `FilterFilename` TEXT NULL DEFAULT '',
  `FilterPath` TEXT NULL DEFAULT '',
  `DeleteSource` TEXT NULL DEFAULT '0',
  `ocrlanguage` TEXT NULL DEFAULT '',
  `subfolders` TEXT NULL DEFAULT '0',
  `PackPDF` TEXT NULL DEFAULT '0',
  `CONVERT_1BPP` TEXT NULL DEFAULT '0',
  `CONVERT_8BPP` TEXT NULL DEFAULT '0',
  `SCALE_FACTOR` TEXT NULL DEFAULT '0',
  `JPEG_QUALITY_COLOUR` TEXT NULL DEFAULT '0',
  `JPEG_QUALITY_GRAY` TEXT NULL DEFAULT '0',
  `MakePDFA` TEXT NULL DEFAULT '0',
  `AutoRotate` TEXT NULL DEFAULT '0',
  `pdfRotation` TEXT NULL DEFAULT '0',
  `pdfRotationDegree` TEXT NULL DEFAULT '',
  `AddTextfield` TEXT NULL DEFAULT '0',
  `TextFieldName` TEXT NULL DEFAULT '',
  `TextfieldText` TEXT NULL DEFAULT '',
  `Fontsize` TEXT NULL DEFAULT '0',
  `Fontcolor` TEXT NULL DEFAULT '',
  `Bordercolor` TEXT NULL DEFAULT '',
  `Backgroundcolor` TEXT NULL DEFAULT '',
  `DistanceFromBottomLeftMM` TEXT NULL DEFAULT '0',
  `DistanceFromBottomTopMM` TEXT NULL DEFAULT '0',
  `TextFieldWidth` TEXT NULL DEFAULT '0',
  `TextFieldHigh` TEXT NULL DEFAULT '0',
  `AddTextfieldEveryPage` TEXT NULL DEFAULT '0',
  `AddCircle` TEXT NULL DEFAULT '0',
  `CircleFill` TEXT NULL DEFAULT '0',
  `CircleLinecolor` TEXT NULL DEFAULT '',
  `CircleFromLeftMM` TEXT NULL DEFAULT '0',
  `CircleFromBottomMM` TEXT NULL DEFAULT '0',
  `CircleRadius` TEXT NULL DEFAULT '0',
  `BC1` TEXT NULL DEFAULT '0',
  `BC1typ` TEXT NULL DEFAULT '',
  `BC1filter` TEXT NULL DEFAULT '',
  `BC1Hold` TEXT NULL DEFAULT '0',
  `BC2` TEXT NULL DEFAULT '0',
  `BC2typ` TEXT NULL DEFAULT '',
  `BC2filter` TEXT NULL DEFAULT '',
  `BC2Hold` TEXT NULL DEFAULT '0',
  `BC3` TEXT NULL DEFAULT '0',
  `BC3typ` TEXT NULL DEFAULT '',
  `BC3filter` TEXT NULL DEFAULT '',
  `BC3Hold` TEXT NULL DEFAULT '0',
  `BC4` TEXT NULL DEFAULT '0',
  `BC4typ` TEXT NULL DEFAULT '',
  `BC4filter` TEXT NULL DEFAULT '',
  `BC4Hold` TEXT NULL DEFAULT '0',
  `BC5` TEXT NULL DEFAULT '0',
  `BC5typ` TEXT NULL DEFAULT '',
  `BC5filter` TEXT NULL DEFAULT '',
  `BC5Hold` TEXT NULL DEFAULT '0',
  `BC6` TEXT NULL DEFAULT '0',
  `BC6typ` TEXT NULL DEFAULT '',
  `BC6filter` TEXT NULL DEFAULT '',
  `BC6Hold` TEXT NULL DEFAULT '0',
  `BC7` TEXT NULL DEFAULT '0',
  `BC7typ` TEXT NULL DEFAULT '',
  `BC7filter` TEXT NULL DEFAULT '',
  `BC7Hold` TEXT NULL DEFAULT '0',
  `BCOrdering` TEXT NULL DEFAULT '0',
  `BarcodeSplitting` TEXT NULL DEFAULT '0',
  `BarcodeValue` TEXT NULL DEFAULT '',
  `BarcodetypForSplitting` TEXT NULL DEFAULT '',
  `DeleteBarcodePage` TEXT NULL DEFAULT '0',
  `BarcodereadSensitivity` TEXT NULL DEFAULT '',
  `OverwriteExisting` TEXT NULL DEFAULT '0',
  `CreateNewFile` TEXT NULL DEFAULT '0',
  `InsertBeforeFirst` TEXT NULL DEFAULT '0',
  `InsertAfterLast` TEXT NULL DEFAULT '0',
  `FinalStorePath` TEXT NULL DEFAULT '',
  `FinalFileName` TEXT NULL DEFAULT '',
  `CreateMetafile` TEXT NULL DEFAULT '0',
  `MetafileText` TEXT NULL DEFAULT '',
  `MetafileExtension` TEXT NULL DEFAULT '',
  `MetafileStorepath` TEXT NULL DEFAULT '',
  `PageCountFinalPDF` TEXT NULL DEFAULT '0',
  `DeleteBlankPages` TEXT NULL DEFAULT '0',
  `BlankPageConfidence` TEXT NULL DEFAULT '0',
  `DeleteEmptyPageIf1Page` TEXT NULL DEFAULT '0',
  `ConvertToBW` TEXT NULL DEFAULT '0',
  `OutputFormat` TEXT NULL DEFAULT '',
  `FixedPageSplitting` TEXT NULL DEFAULT '0',
  `FixedPageSplittingValue` TEXT NULL DEFAULT '0',
  `ReadXST` TEXT NULL DEFAULT '0',
  `ReadXSTPattern` TEXT NULL DEFAULT '',
  `readLDAP` TEXT NULL DEFAULT '0',
  `ExtendedLDAP` TEXT NULL DEFAULT '0',
  `LDAProot` TEXT NULL DEFAULT '',
  `LDAPserver` TEXT NULL DEFAULT '',
  `LDAProot2` TEXT NULL DEFAULT '',
  `LDAPserver2` TEXT NULL DEFAULT '',
  `LDAProot3` TEXT NULL DEFAULT '',
  `LDAPserver3` TEXT NULL DEFAULT '',
  `LDAProot4` TEXT NULL DEFAULT '',
  `LDAPserver4` TEXT NULL DEFAULT '',
  `LDAProot5` TEXT NULL DEFAULT '',
  `LDAPserver5` TEXT NULL DEFAULT '',
  `LDAPsearchFilter` TEXT NULL DEFAULT '',
  `AddBarcode` TEXT NULL DEFAULT '0',
  `AddBarcodeType` TEXT NULL DEFAULT '',
  `AddBarcodeFactorWidth` TEXT NULL DEFAULT '1',
  `AddBarcodeData` TEXT NULL DEFAULT '',
  `AddBarcodeDistanceLeft` TEXT NULL DEFAULT '0',
  `AddBarcodeDistanceTop` TEXT NULL DEFAULT '0',
  `SAPExportfile` TEXT NULL DEFAULT '0',
  `WriteScanlog` TEXT NULL DEFAULT '0',
  `ScanlogData` TEXT NULL DEFAULT '',
  `ScanlogPath` TEXT NULL DEFAULT '',
  `CreateBackup` TEXT NULL DEFAULT '0',
  `BackupPath` TEXT NULL DEFAULT '',
  `folderCounterDigits` TEXT NULL DEFAULT '1',
  `mainCounterDigits` TEXT NULL DEFAULT '1',
  `totalpageCounterDigits` TEXT NULL DEFAULT '1',
  `PDFTitle` TEXT NULL DEFAULT '',
  `PDFAuthor` TEXT NULL DEFAULT '',
  `PDFSubject` TEXT NULL DEFAULT '',
  `PDFKeywords` TEXT NULL DEFAULT '',
  `FolderPriority` TEXT NULL DEFAULT '',
  `SendEmail` TEXT NULL DEFAULT '0',
  `EmailFrom` TEXT NULL DEFAULT '',
  `EmailTo` TEXT NULL DEFAULT '',
  `EmailCC` TEXT NULL DEFAULT '',
  `EmailBCC` TEXT NULL DEFAULT '',
  `EmailSubject` TEXT NULL DEFAULT '',
  `EmailAttachment` TEXT NULL DEFAULT '0',
  `EmailBody` TEXT NULL DEFAULT '',
  `DeleteProcessedFileAfterMail` TEXT NULL DEFAULT '0',
  `PrintFile` TEXT NULL DEFAULT '0',
  `MorePrinters` TEXT NULL DEFAULT '0',
  `PrintPrinter` TEXT NULL DEFAULT '',
  `PrintPrinter2` TEXT NULL DEFAULT '',
  `PrintPrinter3` TEXT NULL DEFAULT '',
  `PrintPrinter4` TEXT NULL DEFAULT '',
  `PrintPrinter5` TEXT NULL DEFAULT '',
  `PrintCopies` TEXT NULL DEFAULT '',
  `PrintColor` TEXT NULL DEFAULT '0',
  `PrintDuplex` TEXT NULL DEFAULT '0',
  `PrintDuplexOrientation` TEXT NULL DEFAULT '',
  `PrintAllPages` TEXT NULL DEFAULT '0',
  `PrintFromPage` TEXT NULL DEFAULT '0',
  `PrintToPage` TEXT NULL DEFAULT '0',
  `PrintAutorotate` TEXT NULL DEFAULT '0',
  `DeleteProcessedFileAfterPrint` TEXT NULL DEFAULT '0',
  `Regex1` TEXT NULL DEFAULT '0',
  `Regex2` TEXT NULL DEFAULT '0',
  `Regex3` TEXT NULL DEFAULT '0',
  `Regex4` TEXT NULL DEFAULT '0',
  `Regex5` TEXT NULL DEFAULT '0',
  `Regex6` TEXT NULL DEFAULT '0',
  `Regex7` TEXT NULL DEFAULT '0',
  `Regex1Pattern` TEXT NULL DEFAULT '',
  `Regex2Pattern` TEXT NULL DEFAULT '',
  `Regex3Pattern` TEXT NULL DEFAULT '',
  `Regex4Pattern` TEXT NULL DEFAULT '',
  `Regex5Pattern` TEXT NULL DEFAULT '',
  `Regex6Pattern` TEXT NULL DEFAULT '',
  `Regex7Pattern` TEXT NULL DEFAULT '',
  `Regex1Group` TEXT NULL DEFAULT '',
  `Regex2Group` TEXT NULL DEFAULT '',
  `Regex3Group` TEXT NULL DEFAULT '',
  `Regex4Group` TEXT NULL DEFAULT '',
  `Regex5Group` TEXT NULL DEFAULT '',
  `Regex6Group` TEXT NULL DEFAULT '',
  `Regex7Group` TEXT NULL DEFAULT '',
  `upfrontToPDF` TEXT NULL DEFAULT '0',
  `StoreFileSecondLocation` TEXT NULL DEFAULT '',
  `_folder` TEXT NULL DEFAULT '',
  `_username` TEXT NULL DEFAULT '',
  `_password` TEXT NULL DEFAULT '',
  `_ssl` TEXT NULL DEFAULT '0',
  `_port` TEXT NULL DEFAULT '',
  `_server` TEXT NULL DEFAULT '',
  `_emailtyp` TEXT NULL DEFAULT '',
  `_waittime` TEXT NULL DEFAULT '',
  `_deletemail` TEXT NULL DEFAULT '0',
  `ocrActive` TEXT NULL DEFAULT '0',
  `pageNumbering` TEXT NULL DEFAULT '0',
  `pageNumberingPre` TEXT NULL DEFAULT '',
  `pageNumberingPost` TEXT NULL DEFAULT '',
  `pageNumberingMax` TEXT NULL DEFAULT '0',
  `pageNumberingSize` TEXT NULL DEFAULT '0',
  `pageNumberingDistanceLeft` TEXT NULL DEFAULT '0',
  `pageNumberingDistanceBottom` TEXT NULL DEFAULT '0',
  `ImageStamp` TEXT NULL DEFAULT '0',
  `ImageStampFile` TEXT NULL DEFAULT '',
  `ImageStampFaktor` TEXT NULL DEFAULT '0',
  `ImageStampDistanceLeft` TEXT NULL DEFAULT '0',
  `ImageStampDistanceBottom` TEXT NULL DEFAULT '0',
  `AddImageStampEveryPage` TEXT NULL DEFAULT '0',
  `ReadASCII` TEXT NULL DEFAULT '0',
  `ReadASCIIRegEx` TEXT NULL DEFAULT '',
  `MaxThreadsToUse` TEXT NULL DEFAULT '0',
  `ThreadingForMorePages` TEXT NULL DEFAULT '0',
  `EmailAttachmentMinimumSize` TEXT NULL DEFAULT '0',
  `ProcessJPG` TEXT NULL DEFAULT '0',
  `OCRZone1` TEXT NULL DEFAULT '0',
  `OCRZone1Coordinates` TEXT NULL DEFAULT '',
  `OCRZone1Language` TEXT NULL DEFAULT '',
  `OCRZone1RegEx` TEXT NULL DEFAULT '',
  `OCRZone1RegExGroup` TEXT NULL DEFAULT '',
  `OCRZone1CharWhitelist` TEXT NULL DEFAULT '',
  `OCRZone2` TEXT NULL DEFAULT '0',
  `OCRZone2Coordinates` TEXT NULL DEFAULT '',
  `OCRZone2Language` TEXT NULL DEFAULT '',
  `OCRZone2RegEx` TEXT NULL DEFAULT '',
  `OCRZone2RegExGroup` TEXT NULL DEFAULT '',
  `OCRZone2CharWhitelist` TEXT NULL DEFAULT '',
  `OCRZone3` TEXT NULL DEFAULT '0',
  `OCRZone3Coordinates` TEXT NULL DEFAULT '',
  `OCRZone3Language` TEXT NULL DEFAULT '',
  `OCRZone3RegEx` TEXT NULL DEFAULT '',
  `OCRZone3RegExGroup` TEXT NULL DEFAULT '',
  `OCRZone3CharWhitelist` TEXT NULL DEFAULT '',
  `OCRZone4` TEXT NULL DEFAULT '0',
  `OCRZone4Coordinates` TEXT NULL DEFAULT '',
  `OCRZone4Language` TEXT NULL DEFAULT '',
  `OCRZone4RegEx` TEXT NULL DEFAULT '',
  `OCRZone4RegExGroup` TEXT NULL DEFAULT '',
  `OCRZone4CharWhitelist` TEXT NULL DEFAULT '',
  `OCRZone5` TEXT NULL DEFAULT '0',
  `OCRZone5Coordinates` TEXT NULL DEFAULT '',
  `OCRZone5Language` TEXT NULL DEFAULT '',
  `OCRZone5RegEx` TEXT NULL DEFAULT '',
  `OCRZone5RegExGroup` TEXT NULL DEFAULT '',
  `OCRZone5CharWhitelist` TEXT NULL DEFAULT '',
  `OCRZone6` TEXT NULL DEFAULT '0',
  `OCRZone6Coordinates` TEXT NULL DEFAULT '',
  `OCRZone6Language` TEXT NULL DEFAULT '',
  `OCRZone6RegEx` TEXT NULL DEFAULT '',
  `OCRZone6RegExGroup` TEXT NULL DEFAULT '',
  `OCRZone6CharWhitelist` TEXT NULL DEFAULT '',
  `OCRZone7` TEXT NULL DEFAULT '0',
  `OCRZone7Coordinates` TEXT NULL DEFAULT '',
  `OCRZone7Language` TEXT NULL DEFAULT '',
  `OCRZone7RegEx` TEXT NULL DEFAULT '',
  `OCRZone7RegExGroup` TEXT NULL DEFAULT '',
  `OCRZone7CharWhitelist` TEXT NULL DEFAULT '',
  `FaxDocument` TEXT NULL DEFAULT '0',
  `FaxNumber` TEXT NULL DEFAULT '',
  `FaxIP` TEXT NULL DEFAULT '',
  `FaxDeleteProcessedFileAfterFax` TEXT NULL DEFAULT '0',
  `FaxEmailAfterFax` TEXT NULL DEFAULT '0',
  `FaxMailaddress` TEXT NULL DEFAULT '',
  `TemplateManagementActive` TEXT NULL DEFAULT '0',
  `MainOCRWithWhitelist` TEXT NULL DEFAULT '',
  `ESMEnabled` TEXT NULL DEFAULT '0',
  `ESMExecuteTime` TEXT NULL DEFAULT '',
  `ESMScriptFile` TEXT NULL DEFAULT '',
  `PictureEnhancement` TEXT NULL DEFAULT '0',
  `PicConvertTo8BppGrayScaleAdv` TEXT NULL DEFAULT '0',
  `PicRemoveRedComponent` TEXT NULL DEFAULT '0',
  `PicRemoveGreenComponent` TEXT NULL DEFAULT '0',
  `PicRemoveBlueComponent` TEXT NULL DEFAULT '0',
  `PicDelate4Directions` TEXT NULL DEFAULT '0',
  `PicDelate8Directions` TEXT NULL DEFAULT '0',
  `PicFxBitonalErode8` TEXT NULL DEFAULT '0',
  `PicDespeckle` TEXT NULL DEFAULT '0',
  `PicDespeckleMore` TEXT NULL DEFAULT '0',
  `PicBitonalRemoveIsolatedDots2x2` TEXT NULL DEFAULT '0',
  `PicAutoDeskew` TEXT NULL DEFAULT '0',
  `PicRemoveHolePunch` TEXT NULL DEFAULT '0',
  `PicRemoveLinesHorizontal` TEXT NULL DEFAULT '0',
  `PicRemoveLinesVertical` TEXT NULL DEFAULT '0',
  `PicBitonalTreshhold` TEXT NULL DEFAULT '0',
  `ExtractTextAsMetafile` TEXT NULL DEFAULT '0',
  `ExtractTextAsMetafilePageSeperator` TEXT NULL DEFAULT '',
  `outputAsJPG` TEXT NULL DEFAULT '0',
  `LoopSecurity` TEXT NULL DEFAULT '0',
  `DPIConvert2TIF` TEXT NULL DEFAULT '200',
  `DeleteLogfileDaily` TEXT NULL DEFAULT '0',
  `PickLog` TEXT NULL DEFAULT '0',
  `PickLogPath` TEXT NULL DEFAULT '',
  `FolderResponseDelay` TEXT NULL DEFAULT '0',
  `CheckForUpdates` TEXT NULL DEFAULT '0',
  `IsMasterServer` TEXT NULL DEFAULT '0',
  `IsSlaveServer` TEXT NULL DEFAULT '0',
  `MasterServerIP` TEXT NULL DEFAULT '',
  `dsDigitalSign` TEXT NULL DEFAULT '0',
  `CertificateExists` TEXT NULL DEFAULT '0',
  `ChangeFileOwner` TEXT NULL DEFAULT '0',
  `ChangeFileOwnerValue` TEXT NULL DEFAULT '',
  `ReadString` TEXT NULL DEFAULT '0',
  `ReadSTRINGRegEx` TEXT NULL DEFAULT '',
  `ReadSTRINGFileExtension` TEXT NULL DEFAULT '',
  `AddBarcodeStamp` TEXT NULL DEFAULT '0',
  `AddBarcodeStampValue` TEXT NULL DEFAULT '',
  `AddBarcodeStampDistLeft` TEXT NULL DEFAULT '0',
  `AddBarcodeStampDistTop` TEXT NULL DEFAULT '0',
  `AddBarcodeStampFaktor` TEXT NULL DEFAULT '',
  `AddBarcodeStampEveryPage` TEXT NULL DEFAULT '0',
  `EmailCheckAttachmentSize` TEXT NULL DEFAULT '0',
  `EmailMaxAttachmentSize` TEXT NULL DEFAULT '0',
  `EmptyTheRootDirectoryWhenStart` TEXT NULL DEFAULT '0',
  `OCRZone1DeleteBlanks` TEXT NULL DEFAULT '0',
  `OCRZone2DeleteBlanks` TEXT NULL DEFAULT '0',
  `OCRZone3DeleteBlanks` TEXT NULL DEFAULT '0',
  `OCRZone4DeleteBlanks` TEXT NULL DEFAULT '0',
  `OCRZone5DeleteBlanks` TEXT NULL DEFAULT '0',
  `OCRZone6DeleteBlanks` TEXT NULL DEFAULT '0',
  `OCRZone7DeleteBlanks` TEXT NULL DEFAULT '0',
  `OCRZone1CharacterReplace` TEXT NULL DEFAULT '',
  `OCRZone2CharacterReplace` TEXT NULL DEFAULT '',
  `OCRZone3CharacterReplace` TEXT NULL DEFAULT '',
  `OCRZone4CharacterReplace` TEXT NULL DEFAULT '',
  `OCRZone5CharacterReplace` TEXT NULL DEFAULT '',
  `OCRZone6CharacterReplace` TEXT NULL DEFAULT '',
  `OCRZone7CharacterReplace` TEXT NULL DEFAULT '',
  `PDF_A_Standard` TEXT NULL DEFAULT '',
  `BlankSpaceDetectorValue` TEXT NULL DEFAULT '',
  `GDrive_enabled` TEXT NULL DEFAULT '0',
  `GDrive_Basefolder` TEXT NULL DEFAULT '',
  `GDrive_Foldername` TEXT NULL DEFAULT '',
  `GDrive_Filename` TEXT NULL DEFAULT '',
  `GDrive_RenameFileIfExists` TEXT NULL DEFAULT '0',
  `SharePoint_enabled` TEXT NULL DEFAULT '0',
  `SharePoint_Online` TEXT NULL DEFAULT '0',
  `SharePoint_uri` TEXT NULL DEFAULT '',
  `SharePoint_Folder` TEXT NULL DEFAULT '',
  `SharePoint_useremail` TEXT NULL DEFAULT '',
  `SharePoint_userpass` TEXT NULL DEFAULT '',
  `SharePoint_OverwriteIfExists` TEXT NULL DEFAULT '0',
  `SharePoint_NewVersionIfExists` TEXT NULL DEFAULT '0',
  `SharePoint_UserEncrypted` TEXT NULL DEFAULT '',
  `SharePoint_filename` TEXT NULL DEFAULT '',
  `SharePoint_foldername` TEXT NULL DEFAULT '',
  `Dropbox_enabled` TEXT NULL DEFAULT '0',
  `Dropbox_AccessToken` TEXT NULL DEFAULT '',
  `Dropbox_filename` TEXT NULL DEFAULT '',
  `Dropbox_foldername` TEXT NULL DEFAULT '',
  `Dropbox_OverwriteIfExists` TEXT NULL DEFAULT '0',
  `Dropbox_NewVersionIfExists` TEXT NULL DEFAULT '0',
  `AttachMetadataFileToPDF` TEXT NULL DEFAULT '0',
  `Ftp_enabled` TEXT NULL DEFAULT '0',
  `Ftp_ServerAddress` TEXT NULL DEFAULT '',
  `Ftp_Basefolder` TEXT NULL DEFAULT '',
  `Ftp_username` TEXT NULL DEFAULT '',
  `Ftp_userpass` TEXT NULL DEFAULT '',
  `Ftp_OverwriteIfExists` TEXT NULL DEFAULT '0',
  `Ftp_NewVersionIfExists` TEXT NULL DEFAULT '0',
  `Ftp_UserpassEncrypted` TEXT NULL DEFAULT '',
  `Ftp_filename` TEXT NULL DEFAULT '',
  `Ftp_foldername` TEXT NULL DEFAULT '',
  `CloudDeleteFileAfterProcess` TEXT NULL DEFAULT '0',
  `DeletePagesWithSpecificText` TEXT NULL DEFAULT '0',
  `DeletePagesWithSpecificTextRegEx1` TEXT NULL DEFAULT '',
  `DeletePagesWithSpecificTextRegEx2` TEXT NULL DEFAULT '',
  `DeletePagesWithSpecificTextRegEx3` TEXT NULL DEFAULT '',
  `DeletePagesWithSpecificTextRegEx1G` TEXT NULL DEFAULT '',
  `DeletePagesWithSpecificTextRegEx2G` TEXT NULL DEFAULT '',
  `DeletePagesWithSpecificTextRegEx3G` TEXT NULL DEFAULT '',
  `BlankPageSplitting` TEXT NULL DEFAULT '0',
  `DailyConfigBackupCreate` TEXT NULL DEFAULT '0',
  `DailyConfigBackupHistory` TEXT NULL DEFAULT '0',
  `PicFXEdgeEnhance` TEXT NULL DEFAULT '0',
  `mrcCompression` TEXT NULL DEFAULT '0',
  `GetAlsoBodyOfEmail` TEXT NULL DEFAULT '0',
  `LoggedInUserFromVar` TEXT NULL DEFAULT '',
  `oneQ_active` TEXT NULL DEFAULT '0',
  `oneQ_ProcessName` TEXT NULL DEFAULT '',
  `EmailSaveAttachmentsInSeperateFolder` TEXT NULL DEFAULT '0',
  `EmailSaveAttachmentsInSeperateFolderName` TEXT NULL DEFAULT '',
  `InputMoveFileAfterProcess` TEXT NULL DEFAULT '0',
  `InputMoveFileAfterProcessName` TEXT NULL DEFAULT '',
  `FileFormatNotConvertableFolder` TEXT NULL DEFAULT '',
  `FileFormatNotConvertableEmail` TEXT NULL DEFAULT '',
  `FileFormatNotConvertableAlwaysMail` TEXT NULL DEFAULT '0',
  `AttachMailbodyToFile` TEXT NULL DEFAULT '0',
  `ChangeFolderOwner` TEXT NULL DEFAULT '0',
  `BC7IsJobSplitter` TEXT NULL DEFAULT '0',
  `BC7IsJobSplitterValue` TEXT NULL DEFAULT '',
  `EmailImapMoveToFolder` TEXT NULL DEFAULT '',
  `XeroxEmbActive` TEXT NULL DEFAULT '0',
  `XeroxEmbProcessname` TEXT NULL DEFAULT '',
  `XeroxEmbDescription` TEXT NULL DEFAULT '',
  `XeroxEmbVorlagenaufdruck` TEXT NULL DEFAULT '',
  `XeroxEmbAusgabefarbe` TEXT NULL DEFAULT '',
  `XeroxEmbAuflösung` TEXT NULL DEFAULT '',
  `XeroxEmbVorlagenformat` TEXT NULL DEFAULT '',
  `XeroxEmbXst` TEXT NULL DEFAULT '',
  `XeroxEmbAusgabeformat` TEXT NULL DEFAULT '',
  `JustMoveInputfileToOutputfolder` TEXT NULL DEFAULT '0',
  `Webdav_enabled` TEXT NULL DEFAULT '0',
  `Webdav_Url` TEXT NULL DEFAULT '',
  `Webdav_Port` TEXT NULL DEFAULT '',
  `Webdav_username` TEXT NULL DEFAULT '',
  `Webdav_password` TEXT NULL DEFAULT '',
  `DAenabled` TEXT NULL DEFAULT '0',
  `DAPathToDbFolder` TEXT NULL DEFAULT '',
  `DATags` TEXT NULL DEFAULT '',
  `DAWv` TEXT NULL DEFAULT '2000-01-01 00:00:00',
  `ScaleImageEnabled` TEXT NULL DEFAULT '0',
  `ScaleImageWidthThreshold` TEXT NULL DEFAULT '0',
  `ScaleImageHeightThreshold` TEXT NULL DEFAULT '0',
  `ScaleImageWidthTarget` TEXT NULL DEFAULT '0',
  `ScaleImageHeightTarget` TEXT NULL DEFAULT '0',
  `ScaleImageInterpolation` TEXT NULL DEFAULT '',
  `ScaleImageResolution` TEXT NULL DEFAULT '0',
  `TemplateManagerNutzen` TEXT NULL DEFAULT '0',
  `TemplateManagerTemplateDB` TEXT NULL DEFAULT '',
  `TemplateManagerDoctypeDB` TEXT NULL DEFAULT '',
  `TemplateManagerImageDB` TEXT NULL DEFAULT '',
  `TemplateManagerMinimumConfidence` TEXT NULL DEFAULT '0',
  `TemplateManagerTrainingspfad` TEXT NULL DEFAULT '',
  `TemplateManagerEmail` TEXT NULL DEFAULT '',
  `PdfEncryptionEnabled` TEXT NULL DEFAULT '0',
  `PdfEncryptionUserpass` TEXT NULL DEFAULT '',
  `PdfEncryptionOwnerPass` TEXT NULL DEFAULT '',
  `PdfEncryptionCanPrint` TEXT NULL DEFAULT '0',
  `PdfEncryptionCanCopy` TEXT NULL DEFAULT '0',
  `PdfEncryptionCanModify` TEXT NULL DEFAULT '0',
  `PdfEncryptionCanAddNotes` TEXT NULL DEFAULT '0',
  `PdfEncryptionCanFillFields` TEXT NULL DEFAULT '0',
  `PdfEncryptionCanCopyAccess` TEXT NULL DEFAULT '0',
  `PdfEncryptionCanAssemble` TEXT NULL DEFAULT '0',
  `PdfEncryptionCanPrintFull` TEXT NULL DEFAULT '0',
  `tifCompression` TEXT NULL DEFAULT '',
  `AddMetafileToEmailAsAttachment` TEXT NULL DEFAULT '0',
  `WriteXstCopy` TEXT NULL DEFAULT '0',
  `ESMScriptFileTempStorePath` TEXT NULL DEFAULT '',
  `CreateMetafileANSI` TEXT NULL DEFAULT '0',
  `ReadDatamatrixOnLastPageRegEx` TEXT NULL DEFAULT '0',
  `GetAllBarcodes` TEXT NULL DEFAULT '0',
  `CheckIsAccountDisabled` TEXT NULL DEFAULT '0',
  `WaitForFilesInUse` TEXT NULL DEFAULT '0',
  `WaitForFilesInUseTime` TEXT NULL DEFAULT '0',
  `lckFolderWaitTime` TEXT NULL DEFAULT '0',
  `ScriptingModuleHoldScript` TEXT NULL DEFAULT '0',
  `PdfAdvancedImageCompressionColorDetection` TEXT NULL DEFAULT '0',
  `tm` TEXT NULL DEFAULT '',
  `DataExchanger` TEXT NULL DEFAULT '',
  `ESMFile` TEXT NULL DEFAULT '',
  `SAPExportfileANSI` TEXT NULL DEFAULT '0',
  `ReadDatamatrixOnLastPage` TEXT NULL DEFAULT '0',
  `WriteMetaDateToPDF` TEXT NULL DEFAULT '0',
  `LDAPHomeDirExchange` TEXT NULL DEFAULT '',
  `TheTextInEmailBody` TEXT NULL DEFAULT '0',
  `HelperBCConvert1bppTreshold` TEXT NULL DEFAULT '0',
  `DeleteOrgFilepathAfterProcess` TEXT NULL DEFAULT '0',
  `BC6IsJobSplitter` TEXT NULL DEFAULT '0',
  `BC6IsJobSplitterValue` TEXT NULL DEFAULT '',
  `BC5IsJobSplitter` TEXT NULL DEFAULT '0',
  `BC5IsJobSplitterValue` TEXT NULL DEFAULT '',
  `BC4IsJobSplitter` TEXT NULL DEFAULT '0',
  `BC4IsJobSplitterValue` TEXT NULL DEFAULT '',
  `BC3IsJobSplitter` TEXT NULL DEFAULT '0',
  `BC3IsJobSplitterValue` TEXT NULL DEFAULT '',
  `BC2IsJobSplitter` TEXT NULL DEFAULT '0',
  `BC2IsJobSplitterValue` TEXT NULL DEFAULT '',
  `BC1IsJobSplitter` TEXT NULL DEFAULT '0',
  `BC1IsJobSplitterValue` TEXT NULL DEFAULT '',
  `WriteXmlCopy` TEXT NULL DEFAULT '0',
  `NoSecondMetafileIfScanToExistingPDF` TEXT NULL DEFAULT '0',
  `ConvertXmlToPDF` TEXT NULL DEFAULT '0',
  `ConvertXmlToPDFDeleteXml` TEXT NULL DEFAULT '0',
  `EmbeddFileInPdf` TEXT NULL DEFAULT '0',
  `EmbeddFileExtension` TEXT NULL DEFAULT '',
  `EmbeddFileDeleteAfter` TEXT NULL DEFAULT '0',
  `EmbeddFileEmbeddedFilename` TEXT NULL DEFAULT '',
  `ZUGFeRD` TEXT NULL DEFAULT '0',
  `ZUGFeRD_Profil` TEXT NULL DEFAULT '',
  `HandwrittenOCR` TEXT NULL DEFAULT '0',
  `LDAP_Field` TEXT NULL DEFAULT '',
  `toccoURL` TEXT NULL DEFAULT '',
  `toccoUser` TEXT NULL DEFAULT '',
  `toccoAPIKey` TEXT NULL DEFAULT '',
  `toccoXBusinessHeader` TEXT NULL DEFAULT '',
  `processInformationEmail` TEXT NULL DEFAULT '',
  `vitecUrl` TEXT NULL DEFAULT '',
  `vitecUser` TEXT NULL DEFAULT '',
  `vitecPassword` TEXT NULL DEFAULT '',
  `vitecAdvertise` TEXT NULL DEFAULT '0',
  `toccoResourcePK` TEXT NULL DEFAULT '',
  `OneDriveJSON` TEXT NULL DEFAULT '',
  `emailOutJSON` TEXT NULL DEFAULT '',
  `eGeckoConfig` TEXT NULL DEFAULT '',
  `EfaliaConfig` TEXT NULL DEFAULT '',
  `chatGPT_prompt` TEXT NULL DEFAULT '',
  `chatGPT_temperature` TEXT NULL DEFAULT '',
  `chatGPT_WordLimit` TEXT NULL DEFAULT '0',
  `chatGPT_KiModell` TEXT NULL DEFAULT '',
  `chatGptBatchJSON` TEXT NULL DEFAULT ''
) ENGINE=Aria;

-- settings, licences, debtors (.44, .45)
CREATE TABLE IF NOT EXISTS settings_key_value_store (
  id INT AUTO_INCREMENT PRIMARY KEY, accountID VARCHAR(64) NOT NULL, keyname VARCHAR(255) NOT NULL, valuecontent TEXT NULL,
  modifydate DATETIME NULL, disabled INT NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS debitoren (ipaAccountsID VARCHAR(64) NOT NULL, debitordata LONGTEXT NULL);
CREATE TABLE IF NOT EXISTS licensed_servers (id INT AUTO_INCREMENT PRIMARY KEY, ipa_accounts_id INT NOT NULL, name VARCHAR(255) NOT NULL, createDate DATETIME NULL);
CREATE TABLE IF NOT EXISTS apiserverlic (id INT AUTO_INCREMENT PRIMARY KEY, accountid INT NOT NULL);
CREATE TABLE IF NOT EXISTS apichestclients (id INT AUTO_INCREMENT PRIMARY KEY, accountid INT NOT NULL, active VARCHAR(1) NOT NULL DEFAULT '1');
CREATE TABLE IF NOT EXISTS partner (
  id INT AUTO_INCREMENT PRIMARY KEY, accountid INT NOT NULL, passphrase VARCHAR(255) NULL, license_function TEXT NULL, Licensekey VARCHAR(255) NULL
);

-- account settings and the cloud store of document content (.26)
CREATE TABLE IF NOT EXISTS AccountsCloudStoreSettings (FromAccouunt INT NULL, ForAccount INT NOT NULL, Active INT NOT NULL DEFAULT 1, InCloudStore INT NOT NULL DEFAULT 0);
CREATE TABLE IF NOT EXISTS ext_docstore_gruppen (Acc_ID INT NOT NULL, Active INT NOT NULL DEFAULT 1);
CREATE TABLE IF NOT EXISTS accountsettings (ForAccount INT NOT NULL, DocStoreInDB INT NOT NULL DEFAULT 0, DeactivateUserNotifications INT NOT NULL DEFAULT 0, StoreFilesEncrypted INT NOT NULL DEFAULT 0);
CREATE TABLE IF NOT EXISTS cloudstorecontent (CloudStore_ID INT AUTO_INCREMENT PRIMARY KEY, Acc_ID INT NOT NULL, doc_id INT NULL, FileContent LONGTEXT NULL);
CREATE TABLE IF NOT EXISTS sys_company_groups (ID INT AUTO_INCREMENT PRIMARY KEY, Acc_ID INT NOT NULL);
CREATE TABLE IF NOT EXISTS para_doc (ID INT AUTO_INCREMENT PRIMARY KEY, Acc_ID INT NOT NULL, VisibleTo INT NULL, Active INT NOT NULL DEFAULT 1);
CREATE TABLE IF NOT EXISTS history (ID INT AUTO_INCREMENT PRIMARY KEY, Acc_ID INT NULL, A TEXT NULL, B VARCHAR(64) NULL, C VARCHAR(16) NULL, D VARCHAR(64) NULL, E VARCHAR(64) NULL, F VARCHAR(64) NULL, Active INT NOT NULL DEFAULT 1);

-- templates for recognition (.11: SELECT * reads 5 and 16 columns; .12 TEMPLATEMETADATAINFO), job files (.11), counters (.12)
CREATE TABLE IF NOT EXISTS template (ID INT AUTO_INCREMENT PRIMARY KEY, account_id INT NOT NULL);
CREATE TABLE IF NOT EXISTS templatemetadata (ID INT AUTO_INCREMENT PRIMARY KEY, template_id INT NOT NULL, name VARCHAR(255) NULL, wert TEXT NULL, typ VARCHAR(64) NULL, account_id INT NULL);
CREATE TABLE IF NOT EXISTS templatemetadatainfo (
  ID INT AUTO_INCREMENT PRIMARY KEY, templatemetadata_id INT NOT NULL, x_zone VARCHAR(32) NULL, y_zone VARCHAR(32) NULL, w_zone VARCHAR(32) NULL, h_zone VARCHAR(32) NULL,
  pattern_regex TEXT NULL, group_regex TEXT NULL, `before` TEXT NULL, `after` TEXT NULL, seite INT NULL, RemoveCrLf VARCHAR(8) NULL, RemoveBlanks VARCHAR(8) NULL,
  OCRLanguage VARCHAR(64) NULL, WhitelistCharacters TEXT NULL, OCRContext TEXT NULL
);
CREATE TABLE IF NOT EXISTS TEMPLATEMETADATAINFO (
  ID INT AUTO_INCREMENT PRIMARY KEY, TemplateMetadataID INT NOT NULL, AccountID INT NULL, X_zone VARCHAR(32) NULL, Y_zone VARCHAR(32) NULL, W_zone VARCHAR(32) NULL, H_zone VARCHAR(32) NULL,
  pattern_regex TEXT NULL, group_regex TEXT NULL, `before` TEXT NULL, `after` TEXT NULL, seite INT NULL, RemoveCrLf INT NULL, RemoveBlanks INT NULL,
  OCRLanguage VARCHAR(64) NULL, WhitelistCharacters TEXT NULL, OCRContext TEXT NULL
);
CREATE TABLE IF NOT EXISTS processfile_alt (
  ID INT AUTO_INCREMENT PRIMARY KEY, account_ID INT NOT NULL, OriginalFile VARCHAR(1024) NULL, Processname VARCHAR(255) NULL, ScanDateTime DATETIME NULL,
  Tries INT NOT NULL DEFAULT 0, NextTry DATETIME NULL, ReservedByServer VARCHAR(64) NULL, Priority INT NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS MAINCOUNTER (AccountID INT NOT NULL, mastercounter INT NOT NULL DEFAULT 0, pagescounter INT NOT NULL DEFAULT 0);
CREATE TABLE IF NOT EXISTS FOLDER (ID INT AUTO_INCREMENT PRIMARY KEY, Name VARCHAR(255) NOT NULL, AccountID INT NOT NULL);
CREATE TABLE IF NOT EXISTS Folder (ID INT AUTO_INCREMENT PRIMARY KEY, Name VARCHAR(255) NOT NULL, AccountID INT NOT NULL);
CREATE TABLE IF NOT EXISTS FOLDERCOUNTER (FolderID INT NULL, counter INT NOT NULL DEFAULT 0, pagescounter INT NOT NULL DEFAULT 0, FolderCounterDate DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP);

-- document-type template hits and deleted files (.33), customer metadata (.46), document text (.7)
CREATE TABLE IF NOT EXISTS dms2_doctypes_def (id INT AUTO_INCREMENT PRIMARY KEY, account INT NOT NULL, deleted INT NOT NULL DEFAULT 0);
CREATE TABLE IF NOT EXISTS dms2_templates (id INT AUTO_INCREMENT PRIMARY KEY, account INT NOT NULL, deleted INT NOT NULL DEFAULT 0);
CREATE TABLE IF NOT EXISTS dms2_templatedocs_def_hit (
  id INT AUTO_INCREMENT PRIMARY KEY, nDocID INT NULL, nAccountID INT NULL, nDocTypeID INT NULL, nDocDefID INT NULL, nDefHitID INT NULL,
  `before` TEXT NULL, `after` TEXT NULL, description TEXT NULL, weight INT NULL, deleted INT NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS dms2_deleted_files (
  id INT AUTO_INCREMENT PRIMARY KEY, nAccountID INT NOT NULL, sPath VARCHAR(1024) NULL, sFilePath VARCHAR(1024) NULL, sFileName VARCHAR(255) NULL,
  sExtension VARCHAR(32) NULL, nFileSizeRaw BIGINT NULL, dtInserted DATETIME NULL, sInsertedBy VARCHAR(255) NULL, dtDeleted DATETIME NULL,
  sDeletedBy VARCHAR(255) NULL, nNodeID INT NULL, nFolderID INT NULL, nDocID INT NULL, nVersion INT NULL, nDocTypeID INT NULL
);
CREATE TABLE IF NOT EXISTS metadata (id INT AUTO_INCREMENT PRIMARY KEY, value TEXT NULL, metadatatemplateid INT NULL, metadatasetid INT NULL);
CREATE TABLE IF NOT EXISTS metadatatemplate (id INT AUTO_INCREMENT PRIMARY KEY, metadatageroupid INT NULL);
CREATE TABLE IF NOT EXISTS metadataset (id INT AUTO_INCREMENT PRIMARY KEY, metadatageroupid INT NULL);
-- the text that GetDocText (IPA_API.7) reads is the one that AddFileToDocStore and EditDoc write to doctext, with its document's account
CREATE OR REPLACE VIEW logic_doctext AS
  SELECT t.docID AS doctextid, t.docID AS docid, d.accountID AS accountid, t.text, t.headertext FROM doctext t JOIN doc d ON d.ID = t.docID;

-- documents of a box (.39 GetAllDocsInBox)
CREATE TABLE IF NOT EXISTS Dokumente (id INT AUTO_INCREMENT PRIMARY KEY, pid INT NULL, name VARCHAR(1024) NULL, cdate DATETIME NULL, deleted INT NOT NULL DEFAULT 0);
CREATE TABLE IF NOT EXISTS Datatransfer (did INT NOT NULL, accountid INT NOT NULL, importance INT NOT NULL DEFAULT 1, mid INT NULL, visible INT NOT NULL DEFAULT 1, boxid INT NULL);
CREATE TABLE IF NOT EXISTS Dokumentenwerte (DokuID INT NOT NULL, DefID INT NOT NULL, Wert TEXT NULL);
CREATE TABLE IF NOT EXISTS tblDokumentenTypesDocumentAttributes (docid INT NOT NULL, datastring LONGTEXT NULL);
CREATE TABLE IF NOT EXISTS Kommentare (id INT AUTO_INCREMENT PRIMARY KEY, pid INT NOT NULL, visible INT NOT NULL DEFAULT 1);

-- ChatGPT cost log (ipa_API.36 reads the first 8 columns with SELECT *)
CREATE TABLE IF NOT EXISTS chat_gpt_cost_log (
  timestamp DATETIME NOT NULL, inputfilename VARCHAR(1024) NULL, model VARCHAR(255) NULL, prompt_tokens INT NULL,
  completion_tokens INT NULL, total_tokens INT NULL, documentCost DOUBLE NULL, AnzahlSeiten INT NULL,
  accountid INT NOT NULL, username VARCHAR(255) NULL, usermail VARCHAR(255) NULL
);

-- versions, SMTP settings, logs and template hits of IPA_API.34, which names its tables in a database `docs`
-- (SetVersion and SetSMTP write DOCS.customers: with lower_case_table_names=0 that is another database name).
CREATE DATABASE IF NOT EXISTS docs CHARACTER SET utf8mb4;
CREATE TABLE IF NOT EXISTS docs.customers (
  id INT AUTO_INCREMENT PRIMARY KEY, customerinfo INT NOT NULL, externalid VARCHAR(255) NULL, version VARCHAR(64) NULL,
  smtp_host VARCHAR(255) NULL, smtp_port VARCHAR(16) NULL, `ssl` INT NOT NULL DEFAULT 0, smtp_user VARCHAR(255) NULL, stdemail VARCHAR(255) NULL,
  smtp_password VARCHAR(255) NULL, authtype VARCHAR(64) NULL, oauth2 TEXT NULL
);
CREATE TABLE IF NOT EXISTS docs.versions (version VARCHAR(64) NOT NULL PRIMARY KEY);
INSERT IGNORE INTO docs.versions VALUES ('1.0.0.0');
CREATE TABLE IF NOT EXISTS docs.log (id INT AUTO_INCREMENT PRIMARY KEY, timestamp DATETIME NULL, loginfo TEXT NULL, mariadb VARCHAR(64) NULL, customerinfo INT NOT NULL);
CREATE TABLE IF NOT EXISTS docs.doctype (id INT AUTO_INCREMENT PRIMARY KEY, customerinfo INT NOT NULL, ablaufdatum INT NULL);
CREATE TABLE IF NOT EXISTS docs.templates (id INT AUTO_INCREMENT PRIMARY KEY, customerinfo INT NOT NULL, name VARCHAR(255) NULL);
CREATE TABLE IF NOT EXISTS docs.doctypetemplates (
  id INT AUTO_INCREMENT PRIMARY KEY, doctypeid INT NOT NULL, templateid INT NOT NULL, metadataid INT NULL,
  `before` TEXT NULL, `after` TEXT NULL, regexdescription TEXT NULL, weight INT NULL
);
CREATE TABLE IF NOT EXISTS docs.document (
  id INT AUTO_INCREMENT PRIMARY KEY, customerinfo INT NOT NULL, typeid INT NULL, datum DATETIME NULL, deleteflag VARCHAR(1) NOT NULL DEFAULT '0',
  archiveflag VARCHAR(1) NOT NULL DEFAULT '0', path VARCHAR(1024) NULL
);
CREATE TABLE IF NOT EXISTS docs.isxrechnung (
  customerinfo INT NOT NULL, docid INT NOT NULL, hidirect BOOLEAN NOT NULL DEFAULT FALSE, xstorno BOOLEAN NOT NULL DEFAULT FALSE, mig BOOLEAN NOT NULL DEFAULT FALSE,
  xemail BOOLEAN NOT NULL DEFAULT FALSE, gsbracket BOOLEAN NOT NULL DEFAULT FALSE, xconvert BOOLEAN NOT NULL DEFAULT FALSE, PRIMARY KEY (customerinfo, docid)
);
