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
-- Marketing documents saved through the DI API stand-in: their DI XML by object type (17 orders, 23 quotations) and key
CREATE TABLE "DI_DOCS" ("ObjType" integer NOT NULL, "DocEntry" integer NOT NULL, "XML" text NOT NULL, PRIMARY KEY ("ObjType", "DocEntry"));
-- Quotations (header, lines) with a few user fields: their types are read with SELECT * … WHERE 1=2
CREATE TABLE "OQUT" ("DocEntry" integer PRIMARY KEY, "U_Ref" varchar(50), "U_DateLiv" date);
CREATE TABLE "QUT1" ("DocEntry" integer NOT NULL, "LineNum" integer NOT NULL, "U_Note" varchar(100), PRIMARY KEY ("DocEntry", "LineNum"));

-- User tables (OUTB), user fields (CUFD), user-defined objects (OUDO) and their child tables (UDO1)
CREATE TABLE "OUTB" ("TableName" varchar(20) PRIMARY KEY, "Descr" varchar(30), "ObjectType" integer DEFAULT 0);
CREATE TABLE "CUFD" ("TableID" varchar(20) NOT NULL, "FieldID" integer NOT NULL, "AliasID" varchar(50) NOT NULL, "Descr" varchar(80),
  "TypeID" char(1), "EditSize" integer, "RelUDO" varchar(20), PRIMARY KEY ("TableID", "FieldID"), UNIQUE ("TableID", "AliasID"));
CREATE TABLE "OUDO" ("Code" varchar(20) PRIMARY KEY, "Name" varchar(100), "TableName" varchar(20), "TYPE" integer);
CREATE TABLE "UDO1" ("Code" varchar(20) NOT NULL, "SonNum" integer NOT NULL, "TableName" varchar(20), PRIMARY KEY ("Code", "SonNum"));
-- Items (SWeight1: weight in kg), business partners, freights (additional expenses), sales orders
CREATE TABLE "OITM" ("ItemCode" varchar(50) PRIMARY KEY, "ItemName" varchar(200), "SWeight1" numeric(19,6));
CREATE TABLE "OCRD" ("CardCode" varchar(15) PRIMARY KEY, "CardName" varchar(100), "ECVatGroup" varchar(8));
CREATE TABLE "OEXD" ("ExpnsCode" integer PRIMARY KEY, "ExpnsName" varchar(20));
CREATE TABLE "ORDR" ("DocEntry" integer PRIMARY KEY);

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
CREATE VIEW oqut AS SELECT * FROM "OQUT";
CREATE VIEW qut1 AS SELECT * FROM "QUT1";
CREATE VIEW outb AS SELECT * FROM "OUTB";
CREATE VIEW cufd AS SELECT * FROM "CUFD";
CREATE VIEW oudo AS SELECT * FROM "OUDO";
CREATE VIEW udo1 AS SELECT * FROM "UDO1";
CREATE VIEW oitm AS SELECT * FROM "OITM";
CREATE VIEW ocrd AS SELECT * FROM "OCRD";
CREATE VIEW oexd AS SELECT * FROM "OEXD";
CREATE VIEW ordr AS SELECT * FROM "ORDR";
