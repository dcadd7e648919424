-- Stand-in for SAP HANA's system views "SYS"."FUNCTIONS", "SYS"."PROCEDURES" and "SYS"."FUNCTION_PARAMETERS"
-- (the catalog questions that IXVINOR_ClassLib.ADOTools asks), answered from PostgreSQL's catalog for every
-- schema of the database. Run by `bash stubs/pg.sh company <SCHEMA>` after stubs/company.sql.
CREATE SCHEMA IF NOT EXISTS "SYS";
CREATE OR REPLACE VIEW "SYS"."FUNCTIONS" AS
  SELECT n.nspname::varchar AS "SCHEMA_NAME", p.proname::varchar AS "FUNCTION_NAME", pg_get_functiondef(p.oid) AS "DEFINITION"
  FROM pg_proc p JOIN pg_namespace n ON n.oid = p.pronamespace WHERE p.prokind = 'f';
CREATE OR REPLACE VIEW "SYS"."PROCEDURES" AS
  SELECT n.nspname::varchar AS "SCHEMA_NAME", p.proname::varchar AS "PROCEDURE_NAME", pg_get_functiondef(p.oid) AS "DEFINITION"
  FROM pg_proc p JOIN pg_namespace n ON n.oid = p.pronamespace WHERE p.prokind = 'p';
CREATE OR REPLACE VIEW "SYS"."FUNCTION_PARAMETERS" AS
  SELECT n.nspname::varchar AS "SCHEMA_NAME", p.proname::varchar AS "FUNCTION_NAME",
    COALESCE(p.proargnames[a.pos], '')::varchar AS "PARAMETER_NAME", a.pos AS "POSITION", 'IN'::varchar AS "PARAMETER_TYPE"
  FROM pg_proc p JOIN pg_namespace n ON n.oid = p.pronamespace CROSS JOIN LATERAL generate_series(1, p.pronargs) AS a(pos)
  WHERE p.prokind = 'f';
