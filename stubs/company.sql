-- Stand-in for an SAP Business One company database (on HANA: a schema): the tables, under SAP's
-- names, that the DI API stand-in (stubs/SAPbobsCOM) and the program read and write, with a few users.
-- Run by `bash stubs/pg.sh company <SCHEMA>`, which (re)creates the schema and runs this file inside it.

-- Users
CREATE TABLE "OUSR" ("USERID" integer PRIMARY KEY, "USER_CODE" varchar(25) NOT NULL UNIQUE, "U_NAME" varchar(155),
  "E_Mail" varchar(100), "SUPERUSER" char(1) DEFAULT 'N', "Locked" char(1) DEFAULT 'N');
-- User query categories, user queries, formatted searches
CREATE TABLE "OQCN" ("CategoryId" integer PRIMARY KEY, "CatName" varchar(100) NOT NULL UNIQUE, "PermMask" varchar(20));
CREATE TABLE "OUQR" ("IntrnalKey" integer NOT NULL, "QCategory" integer NOT NULL, "QName" varchar(100) NOT NULL,
  "QString" text, "QType" char(1) DEFAULT 'W', PRIMARY KEY ("IntrnalKey", "QCategory"), UNIQUE ("QCategory", "QName"));
CREATE TABLE "CSHS" ("IndexID" integer PRIMARY KEY, "FormID" varchar(20), "ItemID" varchar(50), "ColID" varchar(50) DEFAULT '-1',
  "ActionT" integer, "QueryId" integer, "Refresh" char(1) DEFAULT 'N', "FieldID" varchar(50), "FrceRfrsh" char(1) DEFAULT 'N',
  "ByField" char(1) DEFAULT 'N', UNIQUE ("FormID", "ItemID", "ColID"));
-- Internal messages (OALR) and the recipients' inboxes (OAIB)
CREATE TABLE "OALR" ("Code" integer PRIMARY KEY, "Type" char(1), "Priority" integer, "Subject" varchar(254), "UserText" text,
  "UserSign" integer, "CreateDate" timestamp);
CREATE TABLE "OAIB" ("AlertCode" integer NOT NULL, "UserSign" integer NOT NULL, "Opened" char(1) DEFAULT 'N', "RecDate" timestamp,
  PRIMARY KEY ("AlertCode", "UserSign"));

INSERT INTO "OUSR" ("USERID", "USER_CODE", "U_NAME", "E_Mail", "SUPERUSER") VALUES
  (1, 'manager', 'Manager', 'manager@example.com', 'Y'),
  (2, 'user1', 'Utilisateur 1', 'user1@example.com', 'N'),
  (3, 'user2', 'Utilisateur 2', 'user2@example.com', 'N');

-- HANA folds unquoted names to upper case (FROM OUSR reads "OUSR"), PostgreSQL to lower case: the
-- lower-case views (updatable) let both spellings reach the same tables.
CREATE VIEW ousr AS SELECT * FROM "OUSR";
CREATE VIEW oqcn AS SELECT * FROM "OQCN";
CREATE VIEW ouqr AS SELECT * FROM "OUQR";
CREATE VIEW cshs AS SELECT * FROM "CSHS";
CREATE VIEW oalr AS SELECT * FROM "OALR";
CREATE VIEW oaib AS SELECT * FROM "OAIB";
