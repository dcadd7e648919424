-- The company of the example as an eco-tax user of the former system finds it: the DEEE rules (one, 0,50 a kg)
-- in the user table OPT1_DEEE, the item A00001 (2,4 kg) under that rule, the DEEE freight 1. The eco-tax SQL
-- functions and procedures exist (on HANA or SQL Server clsEcotaxe.CheckInstall creates them; PostgreSQL reads
-- neither language, so here they are empty ones with the same names and parameters).
-- Run in the company schema after `bash stubs/pg.sh company SBODEMOFR` (see README.md: psql -c 'SET search_path TO "SBODEMOFR"' -f ...).
CREATE FUNCTION "OPT1_Ecotaxe_fnGetUnitPrice_Weight"(varchar, numeric) RETURNS numeric LANGUAGE sql AS 'SELECT 0';
CREATE FUNCTION "OPT1_Ecotaxe_fnGetUnitPrice_CapStockage"(varchar, numeric) RETURNS numeric LANGUAGE sql AS 'SELECT 0';
CREATE FUNCTION "OPT1_Ecotaxe_fnGetExpnsCode"(varchar, int, varchar, varchar, varchar) RETURNS int LANGUAGE sql AS 'SELECT -1';
CREATE FUNCTION "OPT1_Ecotaxe_fnGetUnitPrice"(varchar, int, date, varchar, varchar, varchar) RETURNS numeric LANGUAGE sql AS 'SELECT 0';
CREATE PROCEDURE "OPT1_Ecotaxe_spCheckDocument"(int, varchar, INOUT int, INOUT varchar) LANGUAGE plpgsql AS 'BEGIN END';
CREATE PROCEDURE "OPT1_Ecotaxe_spCheckItem"(varchar, varchar, INOUT int, INOUT varchar) LANGUAGE plpgsql AS 'BEGIN END';
CREATE TABLE "@OPT1_DEEE" ("Code" varchar(50) PRIMARY KEY, "Name" varchar(100), "U_Description" varchar(100), "U_PallierBas" numeric(19,6),
  "U_PallierHaut" numeric(19,6), "U_TypePrix" varchar(1), "U_MontantS" numeric(19,6), "U_Categorie" varchar(30), "U_Flux" varchar(30));
CREATE TABLE "@OPT1_SORECOP" AS SELECT "Code", "Name", "U_Description", "U_PallierBas", "U_PallierHaut", "U_TypePrix", "U_MontantS" FROM "@OPT1_DEEE";
CREATE TABLE "@OPT1_PARAMSSTD" ("Code" varchar(50) PRIMARY KEY, "Name" varchar(100), "U_ExpnsCode" integer);
INSERT INTO "OUTB" VALUES ('OPT1_DEEE', 'DEEE', 0), ('OPT1_SORECOP', 'SORECOP', 0), ('OPT1_PARAMSSTD', 'Paramètres', 0);
INSERT INTO "@OPT1_DEEE" VALUES ('DEEE_PAM', 'Petits appareils', 'Au poids', 0, 999, 'P', 0.5, 'PAM', 'PAM');
INSERT INTO "@OPT1_PARAMSSTD" VALUES ('DEEE', 'DEEE', 1);
INSERT INTO "OEXD" VALUES (1, 'DEEE');
ALTER TABLE "OITM" ADD "U_OPT1_DEEE" varchar(50), ADD "U_OPT1_SORECOP" varchar(50);
CREATE OR REPLACE VIEW oitm AS SELECT * FROM "OITM";
INSERT INTO "CUFD" ("TableID", "FieldID", "AliasID") VALUES ('OITM', 0, 'OPT1_DEEE'), ('OITM', 1, 'OPT1_SORECOP');
INSERT INTO "OITM" VALUES ('A00001', 'Bouilloire', 2.4, 'DEEE_PAM', NULL);
