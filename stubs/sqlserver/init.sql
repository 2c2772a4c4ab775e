-- Stand-in for SQL Server's system catalog and built-in functions, on PostgreSQL.
-- Run once into the PostgreSQL database "sqlserver" by start.sh.  Every T-SQL database
-- is a schema; "sys" holds the catalog views, the helper functions and the registry.
SET client_min_messages = warning;
CREATE SCHEMA IF NOT EXISTS sys;
CREATE EXTENSION IF NOT EXISTS citext SCHEMA sys;
CREATE TABLE IF NOT EXISTS sys.dbs(name sys.citext PRIMARY KEY, database_id serial, crdate timestamp DEFAULT localtimestamp);
CREATE TABLE IF NOT EXISTS sys.procs(db sys.citext, name sys.citext, src text, object_id serial,
  create_date timestamp DEFAULT localtimestamp, PRIMARY KEY (db, name));
CREATE TABLE IF NOT EXISTS sys.names(lname text PRIMARY KEY, name text);
INSERT INTO sys.dbs(name) VALUES ('master') ON CONFLICT DO NOTHING;
CREATE SCHEMA IF NOT EXISTS master;

-- string + string, datetime +/- days
CREATE OR REPLACE FUNCTION sys.tsql_cat(a text, b text) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT a || b';
CREATE OR REPLACE FUNCTION sys.tsql_tsadd(a timestamp, b float8) RETURNS timestamp LANGUAGE sql IMMUTABLE AS $$SELECT a + b * interval '1 day'$$;
CREATE OR REPLACE FUNCTION sys.tsql_tssub(a timestamp, b float8) RETURNS timestamp LANGUAGE sql IMMUTABLE AS $$SELECT a - b * interval '1 day'$$;
DO $$ BEGIN
  CREATE OPERATOR sys.+ (LEFTARG = text, RIGHTARG = text, FUNCTION = sys.tsql_cat);
  CREATE OPERATOR sys.+ (LEFTARG = timestamp, RIGHTARG = float8, FUNCTION = sys.tsql_tsadd);
  CREATE OPERATOR sys.- (LEFTARG = timestamp, RIGHTARG = float8, FUNCTION = sys.tsql_tssub);
EXCEPTION WHEN duplicate_function OR duplicate_object THEN NULL; END $$;

-- character data compared with numbers converts to the number, as in SQL Server
DO $$ BEGIN
  CREATE CAST (varchar AS integer) WITH INOUT AS IMPLICIT;
  CREATE CAST (varchar AS numeric) WITH INOUT AS IMPLICIT;
EXCEPTION WHEN duplicate_object THEN NULL; END $$;

CREATE OR REPLACE FUNCTION sys.getdate() RETURNS timestamp(3) LANGUAGE sql STABLE AS 'SELECT localtimestamp::timestamp(3)';
CREATE OR REPLACE FUNCTION sys.tsql_len(s text) RETURNS int LANGUAGE sql IMMUTABLE AS $$SELECT length(rtrim(s, ' '))$$;
CREATE OR REPLACE FUNCTION sys.tsql_len(s numeric) RETURNS int LANGUAGE sql IMMUTABLE AS $$SELECT length(s::text)$$;
CREATE OR REPLACE FUNCTION sys.tsql_space(n int) RETURNS text LANGUAGE sql IMMUTABLE AS $$SELECT repeat(' ', n)$$;
CREATE OR REPLACE FUNCTION sys.tsql_str(x float8, n int DEFAULT 10, d int DEFAULT 0) RETURNS text LANGUAGE sql IMMUTABLE AS $$SELECT lpad(round(x::numeric, d)::text, n)$$;
CREATE OR REPLACE FUNCTION sys.tsql_square(x float8) RETURNS float8 LANGUAGE sql IMMUTABLE AS 'SELECT x * x';
CREATE OR REPLACE FUNCTION sys.charindex(f text, s text, st int DEFAULT 1) RETURNS int LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE WHEN strpos(lower(substr(s, greatest(st, 1))), lower(f)) = 0 THEN 0
              ELSE strpos(lower(substr(s, greatest(st, 1))), lower(f)) + greatest(st, 1) - 1 END$$;
CREATE OR REPLACE FUNCTION sys.quotename(s text, q text DEFAULT '[') RETURNS text LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE q WHEN '''' THEN '''' || replace(s, '''', '''''') || ''''
                WHEN '"' THEN '"' || replace(s, '"', '""') || '"'
                ELSE '[' || replace(s, ']', ']]') || ']' END$$;
CREATE OR REPLACE FUNCTION sys.isnumeric(s text) RETURNS int LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE WHEN s ~ '^\s*[-+]?(\d+\.?\d*|\.\d+)([eE][-+]?\d+)?\s*$' THEN 1 ELSE 0 END$$;
CREATE OR REPLACE FUNCTION sys.isnumeric(s numeric) RETURNS int LANGUAGE sql IMMUTABLE AS 'SELECT 1';

-- LIKE pattern (with [..] classes) -> regular expression
CREATE OR REPLACE FUNCTION sys.tsql_like_re(p text) RETURNS text LANGUAGE plpgsql IMMUTABLE AS $$
DECLARE r text := ''; c text; inb boolean := false;
BEGIN
  FOR i IN 1 .. coalesce(length(p), 0) LOOP
    c := substr(p, i, 1);
    IF inb THEN
      IF c = ']' THEN inb := false; r := r || ']';
      ELSIF c = '\' THEN r := r || '\\';
      ELSE r := r || c; END IF;
    ELSIF c = '[' THEN inb := true; r := r || '[';
    ELSIF c = '%' THEN r := r || '.*';
    ELSIF c = '_' THEN r := r || '.';
    ELSIF c ~ '[.^$*+?(){}|\\]' THEN r := r || '\' || c;
    ELSE r := r || c; END IF;
  END LOOP;
  RETURN r;
END $$;
CREATE OR REPLACE FUNCTION sys.patindex(p text, s text) RETURNS int LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE WHEN p IS NULL OR s IS NULL THEN NULL ELSE regexp_instr(s,
    CASE WHEN left(p, 1) = '%' THEN '' ELSE '^' END
    || sys.tsql_like_re(regexp_replace(regexp_replace(p, '^%', ''), '%$', ''))
    || CASE WHEN right(p, 1) = '%' THEN '' ELSE '$' END, 1, 1, 0, 'i') END$$;

-- dates
CREATE OR REPLACE FUNCTION sys.datediff(p text, a timestamp, b timestamp) RETURNS int LANGUAGE sql IMMUTABLE AS $$
SELECT CASE p
 WHEN 'year' THEN extract(year FROM b)::int - extract(year FROM a)::int
 WHEN 'quarter' THEN (extract(year FROM b)::int * 4 + extract(quarter FROM b)::int) - (extract(year FROM a)::int * 4 + extract(quarter FROM a)::int)
 WHEN 'month' THEN (extract(year FROM b)::int * 12 + extract(month FROM b)::int) - (extract(year FROM a)::int * 12 + extract(month FROM a)::int)
 WHEN 'week' THEN ((b::date - extract(dow FROM b)::int) - (a::date - extract(dow FROM a)::int)) / 7
 WHEN 'hour' THEN (extract(epoch FROM date_trunc('hour', b) - date_trunc('hour', a)) / 3600)::int
 WHEN 'minute' THEN (extract(epoch FROM date_trunc('minute', b) - date_trunc('minute', a)) / 60)::int
 WHEN 'second' THEN extract(epoch FROM date_trunc('second', b) - date_trunc('second', a))::int
 WHEN 'millisecond' THEN (extract(epoch FROM b - a) * 1000)::int
 ELSE b::date - a::date END$$;
CREATE OR REPLACE FUNCTION sys.datediff(p text, a text, b text) RETURNS int LANGUAGE sql IMMUTABLE AS 'SELECT sys.datediff(p, a::timestamp, b::timestamp)';
CREATE OR REPLACE FUNCTION sys.dateadd(p text, n float8, d timestamp) RETURNS timestamp LANGUAGE sql IMMUTABLE AS $$
SELECT CASE p
 WHEN 'year' THEN d + make_interval(years => trunc(n)::int)
 WHEN 'quarter' THEN d + make_interval(months => 3 * trunc(n)::int)
 WHEN 'month' THEN d + make_interval(months => trunc(n)::int)
 WHEN 'week' THEN d + make_interval(weeks => trunc(n)::int)
 WHEN 'hour' THEN d + trunc(n) * interval '1 hour'
 WHEN 'minute' THEN d + trunc(n) * interval '1 minute'
 WHEN 'second' THEN d + trunc(n) * interval '1 second'
 WHEN 'millisecond' THEN d + trunc(n) * interval '1 millisecond'
 ELSE d + make_interval(days => trunc(n)::int) END$$;
CREATE OR REPLACE FUNCTION sys.dateadd(p text, n float8, d date) RETURNS date LANGUAGE sql IMMUTABLE AS 'SELECT sys.dateadd(p, n, d::timestamp)::date';
CREATE OR REPLACE FUNCTION sys.dateadd(p text, n float8, d text) RETURNS timestamp LANGUAGE sql IMMUTABLE AS 'SELECT sys.dateadd(p, n, d::timestamp)';
CREATE OR REPLACE FUNCTION sys.datepart(p text, d timestamp, df int DEFAULT 7) RETURNS int LANGUAGE sql IMMUTABLE AS $$
SELECT CASE p WHEN 'weekday' THEN ((extract(dow FROM d)::int + 7 - df) % 7) + 1
  WHEN 'dayofyear' THEN extract(doy FROM d)::int WHEN 'millisecond' THEN (extract(milliseconds FROM d)::int % 1000)
  WHEN 'week' THEN extract(week FROM d)::int
  ELSE date_part(p, d)::int END$$;
CREATE OR REPLACE FUNCTION sys.datepart(p text, d text, df int DEFAULT 7) RETURNS int LANGUAGE sql IMMUTABLE AS 'SELECT sys.datepart(p, d::timestamp, df)';
CREATE OR REPLACE FUNCTION sys.datename(p text, d timestamp, df int, lang text) RETURNS text LANGUAGE sql IMMUTABLE AS $$
SELECT CASE WHEN p = 'weekday' THEN
   (CASE WHEN lower(lang) IN ('spanish', 'español') THEN ARRAY['domingo','lunes','martes','miércoles','jueves','viernes','sábado']
         ELSE ARRAY['Sunday','Monday','Tuesday','Wednesday','Thursday','Friday','Saturday'] END)[extract(dow FROM d)::int + 1]
 WHEN p = 'month' THEN
   (CASE WHEN lower(lang) IN ('spanish', 'español') THEN ARRAY['enero','febrero','marzo','abril','mayo','junio','julio','agosto','septiembre','octubre','noviembre','diciembre']
         ELSE ARRAY['January','February','March','April','May','June','July','August','September','October','November','December'] END)[extract(month FROM d)::int]
 ELSE sys.datepart(p, d)::text END$$;
CREATE OR REPLACE FUNCTION sys.datename(p text, d timestamp, lang text) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT sys.datename(p, d, 7, lang)';
CREATE OR REPLACE FUNCTION sys.year(d timestamp) RETURNS int LANGUAGE sql IMMUTABLE AS 'SELECT extract(year FROM d)::int';
CREATE OR REPLACE FUNCTION sys.month(d timestamp) RETURNS int LANGUAGE sql IMMUTABLE AS 'SELECT extract(month FROM d)::int';
CREATE OR REPLACE FUNCTION sys.day(d timestamp) RETURNS int LANGUAGE sql IMMUTABLE AS 'SELECT extract(day FROM d)::int';
CREATE OR REPLACE FUNCTION sys.year(d text) RETURNS int LANGUAGE sql IMMUTABLE AS 'SELECT extract(year FROM d::timestamp)::int';
CREATE OR REPLACE FUNCTION sys.month(d text) RETURNS int LANGUAGE sql IMMUTABLE AS 'SELECT extract(month FROM d::timestamp)::int';
CREATE OR REPLACE FUNCTION sys.day(d text) RETURNS int LANGUAGE sql IMMUTABLE AS 'SELECT extract(day FROM d::timestamp)::int';
CREATE OR REPLACE FUNCTION sys.eomonth(d timestamp) RETURNS date LANGUAGE sql IMMUTABLE AS $$SELECT (date_trunc('month', d) + interval '1 month - 1 day')::date$$;
CREATE OR REPLACE FUNCTION sys.datefromparts(y int, m int, d int) RETURNS date LANGUAGE sql IMMUTABLE AS 'SELECT make_date(y, m, d)';

-- CONVERT(varchar, date, style) and FORMAT(value, .NET format)
CREATE OR REPLACE FUNCTION sys.tsql_convert(typ text, x timestamp, st int) RETURNS text LANGUAGE sql STABLE AS $$
SELECT left(to_char(x, CASE st
   WHEN 1 THEN 'MM/DD/YY' WHEN 101 THEN 'MM/DD/YYYY' WHEN 2 THEN 'YY.MM.DD' WHEN 102 THEN 'YYYY.MM.DD'
   WHEN 3 THEN 'DD/MM/YY' WHEN 103 THEN 'DD/MM/YYYY' WHEN 4 THEN 'DD.MM.YY' WHEN 104 THEN 'DD.MM.YYYY'
   WHEN 5 THEN 'DD-MM-YY' WHEN 105 THEN 'DD-MM-YYYY' WHEN 10 THEN 'MM-DD-YY' WHEN 110 THEN 'MM-DD-YYYY'
   WHEN 11 THEN 'YY/MM/DD' WHEN 111 THEN 'YYYY/MM/DD' WHEN 12 THEN 'YYMMDD' WHEN 112 THEN 'YYYYMMDD'
   WHEN 8 THEN 'HH24:MI:SS' WHEN 108 THEN 'HH24:MI:SS' WHEN 23 THEN 'YYYY-MM-DD'
   WHEN 20 THEN 'YYYY-MM-DD HH24:MI:SS' WHEN 120 THEN 'YYYY-MM-DD HH24:MI:SS'
   WHEN 21 THEN 'YYYY-MM-DD HH24:MI:SS.MS' WHEN 121 THEN 'YYYY-MM-DD HH24:MI:SS.MS'
   WHEN 126 THEN 'YYYY-MM-DD"T"HH24:MI:SS.MS' ELSE 'Mon DD YYYY HH12:MIAM' END),
   coalesce(nullif(substring(typ FROM '\((\d+)\)'), '')::int, 8000))$$;
CREATE OR REPLACE FUNCTION sys.tsql_convert(typ text, x text, st int) RETURNS text LANGUAGE sql STABLE AS $$
SELECT CASE WHEN typ LIKE '%char%' OR typ = 'text' THEN x
  WHEN st IN (3, 103, 4, 104, 5, 105) THEN to_timestamp(x, 'DD/MM/YYYY HH24:MI:SS')::timestamp::text
  WHEN st IN (1, 101, 10, 110) THEN to_timestamp(x, 'MM/DD/YYYY HH24:MI:SS')::timestamp::text ELSE x END$$;
CREATE OR REPLACE FUNCTION sys.tsql_convert(typ text, x numeric, st int) RETURNS text LANGUAGE sql STABLE AS 'SELECT x::text';
CREATE OR REPLACE FUNCTION sys.tsql_netfmt(f text) RETURNS text LANGUAGE plpgsql IMMUTABLE AS $$
DECLARE r text := ''; i int := 1; n int := length(f); c text; k int; lit text := '';
BEGIN
  WHILE i <= n LOOP
    c := substr(f, i, 1); k := 1;
    WHILE i + k <= n AND substr(f, i + k, 1) = c LOOP k := k + 1; END LOOP;
    IF c IN ('y','M','d','H','h','m','s','f','t') THEN
      IF lit <> '' THEN r := r || '"' || lit || '"'; lit := ''; END IF;
      r := r || CASE c
        WHEN 'y' THEN CASE WHEN k >= 3 THEN 'YYYY' ELSE 'YY' END
        WHEN 'M' THEN CASE k WHEN 1 THEN 'FMMM' WHEN 2 THEN 'MM' WHEN 3 THEN 'TMMon' ELSE 'TMMonth' END
        WHEN 'd' THEN CASE k WHEN 1 THEN 'FMDD' WHEN 2 THEN 'DD' WHEN 3 THEN 'TMDy' ELSE 'TMDay' END
        WHEN 'H' THEN CASE k WHEN 1 THEN 'FMHH24' ELSE 'HH24' END
        WHEN 'h' THEN CASE k WHEN 1 THEN 'FMHH12' ELSE 'HH12' END
        WHEN 'm' THEN CASE k WHEN 1 THEN 'FMMI' ELSE 'MI' END
        WHEN 's' THEN CASE k WHEN 1 THEN 'FMSS' ELSE 'SS' END
        WHEN 'f' THEN 'MS' ELSE 'AM' END;
    ELSE lit := lit || repeat(c, k); END IF;
    i := i + k;
  END LOOP;
  IF lit <> '' THEN r := r || '"' || lit || '"'; END IF;
  RETURN r;
END $$;
CREATE OR REPLACE FUNCTION sys.tsql_format(x timestamp, f text) RETURNS text LANGUAGE sql STABLE AS $$
SELECT to_char(x, CASE f WHEN 'd' THEN 'MM/DD/YYYY' WHEN 'D' THEN 'TMDay, TMMonth DD, YYYY' WHEN 'g' THEN 'MM/DD/YYYY HH12:MI AM'
  ELSE sys.tsql_netfmt(f) END)$$;
CREATE OR REPLACE FUNCTION sys.tsql_numfmt(x numeric, f text) RETURNS text LANGUAGE plpgsql IMMUTABLE AS $$
DECLARE dp text := split_part(f, '.', 2); maxd int; mind int; r text;
BEGIN
  maxd := length(regexp_replace(dp, '[^0#]', '', 'g')); mind := length(regexp_replace(dp, '[^0]', '', 'g'));
  IF position(',' in split_part(f, '.', 1)) > 0 THEN
    r := to_char(round(x, maxd), 'FM999,999,999,999,990' || CASE WHEN maxd > 0 THEN '.' || repeat('0', maxd) ELSE '' END);
  ELSE r := round(x, maxd)::text; END IF;
  IF maxd > mind THEN
    r := regexp_replace(r, '0{1,' || (maxd - mind) || '}$', '');
    r := regexp_replace(r, '\.$', '');
  END IF;
  RETURN r;
END $$;
CREATE OR REPLACE FUNCTION sys.tsql_format(x numeric, f text) RETURNS text LANGUAGE sql STABLE AS $$
SELECT CASE WHEN f ~ '^[NnFfDd]\d*$' THEN
  CASE WHEN upper(left(f, 1)) = 'N' THEN trim(to_char(round(x, coalesce(nullif(substr(f, 2), '')::int, 2)),
                'FM999,999,999,999,990' || CASE WHEN coalesce(nullif(substr(f, 2), '')::int, 2) > 0 THEN '.' || repeat('0', coalesce(nullif(substr(f, 2), '')::int, 2)) ELSE '' END))
       WHEN upper(left(f, 1)) = 'D' THEN lpad(round(x)::text, coalesce(nullif(substr(f, 2), '')::int, 1), '0')
       ELSE round(x, coalesce(nullif(substr(f, 2), '')::int, 2))::text END
  ELSE sys.tsql_numfmt(x, f) END$$;


-- metadata functions
CREATE OR REPLACE FUNCTION sys.db_name(id int DEFAULT NULL) RETURNS text LANGUAGE sql STABLE AS $$
  SELECT name::text FROM sys.dbs WHERE CASE WHEN id IS NULL THEN lower(name::text) = current_schema() ELSE database_id = id END$$;
CREATE OR REPLACE FUNCTION sys.db_id(n text DEFAULT NULL) RETURNS int LANGUAGE sql STABLE AS $$
  SELECT database_id FROM sys.dbs WHERE CASE WHEN n IS NULL THEN lower(name::text) = current_schema() ELSE name = n END$$;
CREATE OR REPLACE FUNCTION sys.schema_name(id int DEFAULT NULL) RETURNS text LANGUAGE sql STABLE AS $$
  SELECT CASE WHEN id IS NULL OR id = to_regnamespace(current_schema())::oid::int THEN 'dbo'
              ELSE (SELECT nspname::text FROM pg_namespace WHERE oid = id) END$$;
CREATE OR REPLACE FUNCTION sys.schema_id(n text DEFAULT 'dbo') RETURNS int LANGUAGE sql STABLE AS $$
  SELECT to_regnamespace(current_schema())::oid::int$$;
CREATE OR REPLACE FUNCTION sys.object_schema_name(id int, dbid int DEFAULT NULL) RETURNS text LANGUAGE sql STABLE AS $$SELECT 'dbo'::text$$;
CREATE OR REPLACE FUNCTION sys.serverproperty(p text) RETURNS text LANGUAGE sql STABLE AS $$
  SELECT CASE upper(p) WHEN 'MACHINENAME' THEN current_setting('tds.machinename', true)
    WHEN 'SERVERNAME' THEN current_setting('tds.machinename', true)
    WHEN 'PRODUCTVERSION' THEN '15.0.2000.5' WHEN 'PRODUCTLEVEL' THEN 'RTM'
    WHEN 'EDITION' THEN 'Developer Edition (64-bit)' WHEN 'ENGINEEDITION' THEN '3'
    WHEN 'COLLATION' THEN 'SQL_Latin1_General_CP1_CI_AS' WHEN 'ISINTEGRATEDSECURITYONLY' THEN '0' END$$;
CREATE OR REPLACE FUNCTION sys.object_id(n text, t text DEFAULT NULL) RETURNS int LANGUAGE plpgsql STABLE AS $$
DECLARE parts text[]; sch text; obj text; r int;
BEGIN
  IF n IS NULL THEN RETURN NULL; END IF;
  parts := string_to_array(replace(replace(n, '[', ''), ']', ''), '.');
  obj := lower(parts[array_length(parts, 1)]);
  sch := CASE WHEN array_length(parts, 1) >= 3 THEN lower(parts[1]) ELSE current_schema() END;
  t := upper(trim(t));
  SELECT c.oid::int INTO r FROM pg_class c JOIN pg_namespace s ON s.oid = c.relnamespace
   WHERE s.nspname = sch AND c.relname = obj AND c.relkind IN ('r', 'v', 'p')
     AND (t IS NULL OR (t = 'U' AND c.relkind IN ('r', 'p')) OR (t = 'V' AND c.relkind = 'v'));
  IF r IS NULL AND (t IS NULL OR t IN ('P', 'PC')) THEN
    SELECT 1000000000 + p.object_id INTO r FROM sys.procs p WHERE lower(p.db::text) = sch AND lower(p.name::text) = obj;
  END IF;
  IF r IS NULL AND (t IS NULL OR t = 'TR') THEN
    SELECT p.oid::int INTO r FROM pg_proc p JOIN pg_namespace s ON s.oid = p.pronamespace
     WHERE s.nspname = sch AND p.proname = obj AND p.prorettype = 'trigger'::regtype;
  END IF;
  RETURN r;
END $$;

-- catalog views (for the current database = current schema)
CREATE OR REPLACE VIEW sys.objects AS
  SELECT c.relname::sys.citext AS name, c.oid::int AS object_id, (CASE c.relkind WHEN 'v' THEN 'V ' ELSE 'U ' END)::varchar(2) AS type,
         c.relnamespace::int AS schema_id, 0 AS parent_object_id, 0 AS is_ms_shipped, localtimestamp::timestamp(3) AS create_date
    FROM pg_class c WHERE c.relnamespace = to_regnamespace(current_schema()) AND c.relkind IN ('r', 'v', 'p')
  UNION ALL
  SELECT p.name, 1000000000 + p.object_id, 'P ', to_regnamespace(current_schema())::oid::int, 0, 0, p.create_date
    FROM sys.procs p WHERE lower(p.db::text) = current_schema()
  UNION ALL
  SELECT f.proname::sys.citext, f.oid::int, 'TR', f.pronamespace::int,
         (SELECT min(tgrelid)::int FROM pg_trigger WHERE tgfoid = f.oid), 0, localtimestamp::timestamp(3)
    FROM pg_proc f WHERE f.pronamespace = to_regnamespace(current_schema()) AND f.prorettype = 'trigger'::regtype;
CREATE OR REPLACE VIEW sys.sysobjects AS
  SELECT name, object_id AS id, type AS xtype, type, 1 AS uid, parent_object_id AS parent_obj, create_date AS crdate FROM sys.objects;
CREATE OR REPLACE VIEW sys.tables AS SELECT * FROM sys.objects WHERE type = 'U ';
CREATE OR REPLACE VIEW sys.views AS SELECT * FROM sys.objects WHERE type = 'V ';
CREATE OR REPLACE VIEW sys.procedures AS SELECT * FROM sys.objects WHERE type = 'P ';
CREATE OR REPLACE VIEW sys.triggers AS
  SELECT name, object_id, parent_object_id AS parent_id, 1 AS parent_class, 0 AS is_ms_shipped, 0 AS is_disabled,
         0 AS is_instead_of_trigger FROM sys.objects WHERE type = 'TR';
CREATE OR REPLACE VIEW sys.schemas AS
  SELECT 'dbo'::sys.citext AS name, to_regnamespace(current_schema())::oid::int AS schema_id, 1 AS principal_id;
CREATE OR REPLACE VIEW sys.indexes AS
  SELECT ic.relname::sys.citext AS name, i.indrelid::int AS object_id, i.indexrelid::int AS index_id,
         2 AS type, i.indisunique::int AS is_unique, i.indisprimary::int AS is_primary_key,
         (i.indpred IS NOT NULL)::int AS has_filter
    FROM pg_index i JOIN pg_class ic ON ic.oid = i.indexrelid
   WHERE ic.relnamespace = to_regnamespace(current_schema());
CREATE OR REPLACE VIEW sys.columns AS
  SELECT a.attrelid::int AS object_id, a.attname::sys.citext AS name, a.attnum::int AS column_id,
         (NOT a.attnotnull)::int AS is_nullable, (a.attidentity <> '')::int AS is_identity,
         (a.attgenerated <> '')::int AS is_computed
    FROM pg_attribute a JOIN pg_class c ON c.oid = a.attrelid
   WHERE c.relnamespace = to_regnamespace(current_schema()) AND a.attnum > 0 AND NOT a.attisdropped;
CREATE OR REPLACE VIEW sys.information_schema_columns AS
  SELECT sys.db_name()::sys.citext AS table_catalog, 'dbo'::sys.citext AS table_schema,
         table_name::text::sys.citext AS table_name, column_name::text::sys.citext AS column_name,
         ordinal_position::int AS ordinal_position, column_default::text AS column_default,
         is_nullable::varchar(3) AS is_nullable, data_type::text AS data_type,
         character_maximum_length::int AS character_maximum_length, numeric_precision::int AS numeric_precision,
         numeric_scale::int AS numeric_scale
    FROM information_schema.columns WHERE table_schema = current_schema();
CREATE OR REPLACE VIEW sys.information_schema_tables AS
  SELECT sys.db_name()::sys.citext AS table_catalog, 'dbo'::sys.citext AS table_schema,
         table_name::text::sys.citext AS table_name,
         (CASE table_type WHEN 'VIEW' THEN 'VIEW' ELSE 'BASE TABLE' END)::varchar(10) AS table_type
    FROM information_schema.tables WHERE table_schema = current_schema();
CREATE OR REPLACE VIEW sys.information_schema_routines AS
  SELECT sys.db_name()::sys.citext AS routine_catalog, 'dbo'::sys.citext AS routine_schema, name AS routine_name,
         'PROCEDURE'::varchar(20) AS routine_type FROM sys.objects WHERE type = 'P ';
CREATE OR REPLACE VIEW sys.databases AS
  SELECT name, database_id, 1 AS is_broker_enabled, 0 AS state, 'ONLINE'::varchar(20) AS state_desc,
         150 AS compatibility_level, 'SQL_Latin1_General_CP1_CI_AS'::varchar(60) AS collation_name,
         0 AS is_read_only, 'MULTI_USER'::varchar(20) AS user_access_desc, crdate AS create_date,
         gen_random_uuid() AS service_broker_guid
    FROM sys.dbs;
CREATE OR REPLACE VIEW sys.sysdatabases AS SELECT name, database_id AS dbid, crdate, 0 AS status FROM sys.dbs;
-- Service Broker: enabled, with nothing left over
CREATE OR REPLACE VIEW sys.conversation_endpoints AS
  SELECT NULL::uuid AS conversation_handle, NULL::sys.citext AS far_service, NULL::int AS service_id,
         NULL::varchar(60) AS state_desc WHERE false;
CREATE OR REPLACE VIEW sys.services AS SELECT NULL::sys.citext AS name, NULL::int AS service_id WHERE false;
CREATE OR REPLACE VIEW sys.service_queues AS
  SELECT NULL::sys.citext AS name, NULL::int AS object_id, NULL::int AS schema_id WHERE false;
CREATE OR REPLACE VIEW sys.service_contracts AS SELECT NULL::sys.citext AS name, NULL::int AS service_contract_id WHERE false;
CREATE OR REPLACE VIEW sys.service_message_types AS SELECT NULL::sys.citext AS name, NULL::int AS message_type_id WHERE false;
CREATE OR REPLACE VIEW sys.transmission_queue AS SELECT NULL::uuid AS conversation_handle WHERE false;
