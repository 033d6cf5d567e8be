-- The CodeLib database that the add-in reads through ODBC (loaded by setup-db.sh).
CREATE DATABASE IF NOT EXISTS CodeLib;
USE CodeLib;

-- Every code table; bCheck marks the ones opened at start.
CREATE TABLE IF NOT EXISTS CodeTable (
  TableName VARCHAR(64) NOT NULL PRIMARY KEY,
  bCheck TINYINT NOT NULL DEFAULT 0,
  CreateTime DATETIME NULL,
  LastOpenTime DATETIME NULL
);

-- A row hides that table from that user.
CREATE TABLE IF NOT EXISTS CodeLink (
  TableName VARCHAR(64) NOT NULL,
  Username VARCHAR(64) NOT NULL,
  PRIMARY KEY (TableName, Username)
);

-- Rights holds gVariables.Permit flags; Password holds EncryptString(password, AppKey).
CREATE TABLE IF NOT EXISTS CodeUsers (
  Username VARCHAR(64) NOT NULL PRIMARY KEY,
  Password VARCHAR(255) NOT NULL DEFAULT '',
  Rights INT NOT NULL DEFAULT 1,
  Accessed DATETIME NULL,
  Logged TINYINT NOT NULL DEFAULT 0
);

-- Each code table T has ItemsT, FilesT and LinksT, laid out as General's below.
-- ParentID 0 puts an item right under its table; bChild marks a leaf; a linked file is a
-- FilesT row whose FileName is a full path and whose FileSize is 0.
CREATE TABLE IF NOT EXISTS ItemsGeneral (
  ID INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  ParentID INT NOT NULL DEFAULT 0,
  Description VARCHAR(255) NOT NULL DEFAULT '',
  bChild TINYINT NOT NULL DEFAULT 1,
  DateAdded DATETIME NULL,
  bDelete TINYINT NOT NULL DEFAULT 0,
  NotesText LONGTEXT NULL,
  Code LONGTEXT NULL,
  Password VARCHAR(255) NULL
);
CREATE TABLE IF NOT EXISTS FilesGeneral (
  ID INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  ItemID INT NOT NULL,
  FileName VARCHAR(255) NOT NULL,
  Modified DATETIME NULL,
  DateAdded DATETIME NULL,
  FileSize BIGINT NOT NULL DEFAULT 0,
  File LONGBLOB NULL
);
CREATE TABLE IF NOT EXISTS LinksGeneral (
  ItemID INT NOT NULL,
  LinkID INT NOT NULL,
  PRIMARY KEY (ItemID, LinkID)
);
INSERT IGNORE INTO CodeTable (TableName, bCheck, CreateTime) VALUES ('General', 1, NOW());

-- The first user: admin, password admin (EncryptString("admin", AppKey)), read-write and admin.
INSERT IGNORE INTO CodeUsers (Username, Password, Rights) VALUES ('admin', 'XDLfEE3atO0s66HgLrjitA==', 9);
