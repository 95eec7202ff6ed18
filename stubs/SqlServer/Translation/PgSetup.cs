// Part of the SQL Server stand-in (see Program.cs): what each PostgreSQL database gets before its first statement:
// schema dbo first on the search path, case-insensitive text (citext), the helper functions that translated
// built-ins call (schema tsql), and the parts of SQL Server's catalog that the program reads (schema sys and
// tsql_information_schema, for INFORMATION_SCHEMA). Idempotent: it may run again (e.g. after a restore).
namespace SqlServerStandIn.Translation
{
    /// <summary>
    /// Most of the sys catalog here is built from PostgreSQL's own catalog, so some columns are
    /// fixed where SQL Server reports real values. sys.objects gives the statement's time as
    /// create_date and modify_date for every table, view and constraint, where SQL Server keeps
    /// each object's real creation and change times; only rows from tsql.modules carry their own
    /// dates.
    /// </summary>
    static class PgSetup
    {
        /// <summary>
        /// SERVERPROPERTY answers fixed strings for the product version, level, edition and
        /// collation, and DATABASEPROPERTYEX answers ONLINE, SIMPLE, READ_WRITE and MULTI_USER for
        /// any database that exists. A real SQL Server reports its own settings for each of these.
        /// </summary>
        public const string Sql = @"
SET check_function_bodies = off;
SET client_min_messages = warning;
CREATE EXTENSION IF NOT EXISTS citext SCHEMA public;
CREATE SCHEMA IF NOT EXISTS dbo;
CREATE SCHEMA IF NOT EXISTS tsql;
CREATE SCHEMA IF NOT EXISTS sys;
CREATE SCHEMA IF NOT EXISTS tsql_information_schema;
DO $$ BEGIN EXECUTE format('ALTER DATABASE %I SET search_path = dbo, public', current_database()); END $$;
SET search_path = dbo, public;

-- bit is boolean: integers compare with it and are stored into it as SQL Server converts them.
UPDATE pg_catalog.pg_cast SET castcontext = 'a'
 WHERE (castsource, casttarget) IN (('integer'::regtype, 'boolean'::regtype), ('boolean'::regtype, 'integer'::regtype)) AND castcontext = 'e';
CREATE OR REPLACE FUNCTION tsql.bool_eq_int(boolean, integer) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT $1 = ($2 <> 0)';
CREATE OR REPLACE FUNCTION tsql.int_eq_bool(integer, boolean) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT ($1 <> 0) = $2';
CREATE OR REPLACE FUNCTION tsql.bool_ne_int(boolean, integer) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT $1 <> ($2 <> 0)';
CREATE OR REPLACE FUNCTION tsql.int_ne_bool(integer, boolean) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT ($1 <> 0) <> $2';
CREATE OR REPLACE FUNCTION tsql.bool_gt_int(boolean, integer) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT $1::int > $2';
CREATE OR REPLACE FUNCTION tsql.bool_lt_int(boolean, integer) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT $1::int < $2';
CREATE OR REPLACE FUNCTION tsql.bool_ge_int(boolean, integer) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT $1::int >= $2';
CREATE OR REPLACE FUNCTION tsql.bool_le_int(boolean, integer) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT $1::int <= $2';
CREATE OR REPLACE FUNCTION tsql.text_add(text, text) RETURNS text LANGUAGE sql IMMUTABLE STRICT AS 'SELECT $1 || $2';
CREATE OR REPLACE FUNCTION tsql.citext_add(citext, citext) RETURNS citext LANGUAGE sql IMMUTABLE STRICT AS 'SELECT ($1::text || $2::text)::citext';
CREATE OR REPLACE FUNCTION tsql.ts_add_days(timestamp, double precision) RETURNS timestamp LANGUAGE sql IMMUTABLE STRICT AS 'SELECT $1 + $2 * interval ''1 day''';
CREATE OR REPLACE FUNCTION tsql.ts_sub_days(timestamp, double precision) RETURNS timestamp LANGUAGE sql IMMUTABLE STRICT AS 'SELECT $1 - $2 * interval ''1 day''';
-- datetime + datetime adds the second as its distance from 1900-01-01 (a date plus a time cast to datetime)
CREATE OR REPLACE FUNCTION tsql.ts_add_ts(timestamp, timestamp) RETURNS timestamp LANGUAGE sql IMMUTABLE STRICT AS 'SELECT $1 + ($2 - timestamp ''1900-01-01'')';
DO $$
DECLARE o record;
BEGIN
  FOR o IN SELECT * FROM (VALUES
      ('=', 'boolean', 'integer', 'tsql.bool_eq_int'), ('=', 'integer', 'boolean', 'tsql.int_eq_bool'),
      ('<>', 'boolean', 'integer', 'tsql.bool_ne_int'), ('<>', 'integer', 'boolean', 'tsql.int_ne_bool'),
      ('>', 'boolean', 'integer', 'tsql.bool_gt_int'), ('<', 'boolean', 'integer', 'tsql.bool_lt_int'),
      ('>=', 'boolean', 'integer', 'tsql.bool_ge_int'), ('<=', 'boolean', 'integer', 'tsql.bool_le_int'),
      ('+', 'text', 'text', 'tsql.text_add'), ('+', 'citext', 'citext', 'tsql.citext_add'),
      ('+', 'timestamp', 'double precision', 'tsql.ts_add_days'), ('-', 'timestamp', 'double precision', 'tsql.ts_sub_days'),
      ('+', 'timestamp', 'timestamp', 'tsql.ts_add_ts')) AS v(op, l, r, f)
  LOOP
    IF NOT EXISTS (SELECT 1 FROM pg_operator WHERE oprname = o.op AND oprleft = o.l::regtype AND oprright = o.r::regtype) THEN
      EXECUTE format('CREATE OPERATOR public.%s (LEFTARG = %s, RIGHTARG = %s, FUNCTION = %s)', o.op, o.l, o.r, o.f);
    END IF;
  END LOOP;
END $$;

-- Text that holds numbers, dates, flags or ids compares with them and computes with numbers, and is stored into
-- such columns, as SQL Server converts it ('' reads as 0): for citext values and for text ones (a parameter bound
-- as text). citext beside text compares ignoring case.
CREATE OR REPLACE FUNCTION tsql.num(text) RETURNS numeric LANGUAGE sql IMMUTABLE STRICT AS
  $f$SELECT CASE WHEN btrim($1) = '' THEN 0 ELSE btrim($1)::numeric END$f$;
DO $$
DECLARE s text; t text; o record; f text; conv text; ops text[];
BEGIN
  FOREACH s IN ARRAY ARRAY['citext', 'text'] LOOP
    FOREACH t IN ARRAY ARRAY['integer', 'bigint', 'smallint', 'numeric', 'double precision', 'real', 'date', 'timestamp without time zone', 'time without time zone', 'boolean', 'uuid'] LOOP
      conv := CASE WHEN t IN ('integer', 'bigint', 'smallint', 'numeric') THEN 'tsql.num(%s::text)'
                   WHEN t = 'boolean' THEN 'tsql.to_bit(%s::text)'
                   WHEN t IN ('date', 'timestamp without time zone') THEN format('CAST(tsql.to_datetime(%%s::text, 0) AS %s)', t)
                   ELSE format('CAST(%%s AS %s)', t) END;
      ops := CASE WHEN t IN ('integer', 'bigint', 'smallint', 'numeric', 'double precision', 'real') THEN ARRAY['=', '<>', '<', '>', '<=', '>=', '+', '-', '*', '/'] ELSE ARRAY['=', '<>', '<', '>', '<=', '>='] END;
      FOR o IN SELECT op, CASE op WHEN '=' THEN 'eq' WHEN '<>' THEN 'ne' WHEN '<' THEN 'lt' WHEN '>' THEN 'gt' WHEN '<=' THEN 'le' WHEN '>=' THEN 'ge'
                              WHEN '+' THEN 'add' WHEN '-' THEN 'sub' WHEN '*' THEN 'mul' ELSE 'div' END AS n FROM unnest(ops) AS op LOOP
        f := format('tsql.%s_%s_%s', o.n, s, translate(t, ' ', '_'));
        EXECUTE format('CREATE OR REPLACE FUNCTION %s(%s, %s) RETURNS %s LANGUAGE sql IMMUTABLE AS %L', f, s, t,
                       CASE WHEN o.n IN ('add', 'sub', 'mul', 'div') THEN 'numeric' ELSE 'boolean' END, format('SELECT %s %s $2', format(conv, '$1'), o.op));
        IF NOT EXISTS (SELECT 1 FROM pg_operator WHERE oprname = o.op AND oprleft = s::regtype AND oprright = t::regtype) THEN
          EXECUTE format('CREATE OPERATOR public.%s (LEFTARG = %s, RIGHTARG = %s, FUNCTION = %s)', o.op, s, t, f);
        END IF;
        f := format('tsql.%s_%s_%s', o.n, translate(t, ' ', '_'), s);
        EXECUTE format('CREATE OR REPLACE FUNCTION %s(%s, %s) RETURNS %s LANGUAGE sql IMMUTABLE AS %L', f, t, s,
                       CASE WHEN o.n IN ('add', 'sub', 'mul', 'div') THEN 'numeric' ELSE 'boolean' END, format('SELECT $1 %s %s', o.op, format(conv, '$2')));
        IF NOT EXISTS (SELECT 1 FROM pg_operator WHERE oprname = o.op AND oprleft = t::regtype AND oprright = s::regtype) THEN
          EXECUTE format('CREATE OPERATOR public.%s (LEFTARG = %s, RIGHTARG = %s, FUNCTION = %s)', o.op, t, s, f);
        END IF;
      END LOOP;
      IF NOT EXISTS (SELECT 1 FROM pg_cast WHERE castsource = s::regtype AND casttarget = t::regtype) THEN
        EXECUTE format('CREATE CAST (%s AS %s) WITH INOUT AS ASSIGNMENT', s, t);
      END IF;
    END LOOP;
  END LOOP;
  FOR o IN SELECT * FROM (VALUES ('=', 'eq'), ('<>', 'ne'), ('<', 'lt'), ('>', 'gt'), ('<=', 'le'), ('>=', 'ge')) AS v(op, n) LOOP
    EXECUTE format('CREATE OR REPLACE FUNCTION tsql.%s_citext_text(citext, text) RETURNS boolean LANGUAGE sql IMMUTABLE AS %L', o.n, format('SELECT $1 %s $2::citext', o.op));
    EXECUTE format('CREATE OR REPLACE FUNCTION tsql.%s_text_citext(text, citext) RETURNS boolean LANGUAGE sql IMMUTABLE AS %L', o.n, format('SELECT $1::citext %s $2', o.op));
    IF NOT EXISTS (SELECT 1 FROM pg_operator WHERE oprname = o.op AND oprleft = 'citext'::regtype AND oprright = 'text'::regtype) THEN
      EXECUTE format('CREATE OPERATOR public.%s (LEFTARG = citext, RIGHTARG = text, FUNCTION = tsql.%s_citext_text)', o.op, o.n);
    END IF;
    IF NOT EXISTS (SELECT 1 FROM pg_operator WHERE oprname = o.op AND oprleft = 'text'::regtype AND oprright = 'citext'::regtype) THEN
      EXECUTE format('CREATE OPERATOR public.%s (LEFTARG = text, RIGHTARG = citext, FUNCTION = tsql.%s_text_citext)', o.op, o.n);
    END IF;
  END LOOP;
  -- bit converts to every number type as SQL Server converts it (PostgreSQL has boolean -> integer only), stored into one too
  FOREACH t IN ARRAY ARRAY['bigint', 'smallint', 'numeric', 'double precision', 'real'] LOOP
    EXECUTE format('CREATE OR REPLACE FUNCTION tsql.bit_to_%s(boolean) RETURNS %s LANGUAGE sql IMMUTABLE AS %L', replace(t, ' ', '_'), t, format('SELECT $1::integer::%s', t));
    IF NOT EXISTS (SELECT 1 FROM pg_cast WHERE castsource = 'boolean'::regtype AND casttarget = t::regtype) THEN
      EXECUTE format('CREATE CAST (boolean AS %s) WITH FUNCTION tsql.bit_to_%s(boolean) AS ASSIGNMENT', t, replace(t, ' ', '_'));
    END IF;
  END LOOP;
  -- and a number of every type is stored into bit as SQL Server stores it (not 0 is 1)
  FOREACH t IN ARRAY ARRAY['bigint', 'smallint', 'numeric'] LOOP
    EXECUTE format('CREATE OR REPLACE FUNCTION tsql.%s_to_bit(%s) RETURNS boolean LANGUAGE sql IMMUTABLE AS %L', t, t, 'SELECT $1 <> 0');
    IF NOT EXISTS (SELECT 1 FROM pg_cast WHERE castsource = t::regtype AND casttarget = 'boolean'::regtype) THEN
      EXECUTE format('CREATE CAST (%s AS boolean) WITH FUNCTION tsql.%s_to_bit(%s) AS ASSIGNMENT', t, t, t);
    END IF;
  END LOOP;
END $$;

-- built-in functions
CREATE OR REPLACE FUNCTION tsql.isnull(anycompatible, anycompatible) RETURNS anycompatible LANGUAGE sql IMMUTABLE AS 'SELECT COALESCE($1, $2)';
CREATE OR REPLACE FUNCTION tsql.isnull(boolean, integer) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT COALESCE($1, $2 <> 0)';
-- a time in place of a datetime converts as SQL Server converts it: on 1900-01-01
CREATE OR REPLACE FUNCTION tsql.isnull(timestamp, time) RETURNS timestamp LANGUAGE sql IMMUTABLE AS 'SELECT COALESCE($1, DATE ''1900-01-01'' + $2)';
-- ISNULL(x, ''): '' as x's type takes it, as SQL Server converts it (text '', number 0, date 1900-01-01)
CREATE OR REPLACE FUNCTION tsql.isnull_blank(v anyelement) RETURNS anyelement LANGUAGE plpgsql IMMUTABLE AS $f$
DECLARE r ALIAS FOR $0;
BEGIN
  IF v IS NOT NULL THEN RETURN v; END IF;
  BEGIN r := ''; EXCEPTION WHEN others THEN
    BEGIN r := '0'; EXCEPTION WHEN others THEN r := '1900-01-01'; END;
  END;
  RETURN r;
END $f$;
DROP FUNCTION IF EXISTS tsql.isnull(citext, anynonarray);
CREATE OR REPLACE FUNCTION tsql.getdate() RETURNS timestamp(3) LANGUAGE sql STABLE AS 'SELECT statement_timestamp()::timestamp(3)';
CREATE OR REPLACE FUNCTION tsql.to_bit(anyelement) RETURNS boolean LANGUAGE sql IMMUTABLE AS $f$
  SELECT CASE WHEN $1 IS NULL THEN NULL
              WHEN pg_typeof($1) = 'boolean'::regtype THEN $1::text::boolean
              WHEN pg_typeof($1) IN ('text'::regtype, 'citext'::regtype, 'unknown'::regtype) THEN
                   CASE lower(btrim($1::text)) WHEN 'true' THEN true WHEN 'false' THEN false ELSE btrim($1::text)::numeric <> 0 END
              ELSE $1::text::numeric <> 0 END $f$;
CREATE OR REPLACE FUNCTION tsql.to_bit(text) RETURNS boolean LANGUAGE sql IMMUTABLE AS $f$
  SELECT CASE lower(btrim($1)) WHEN 'true' THEN true WHEN 'false' THEN false WHEN '' THEN false ELSE btrim($1)::numeric <> 0 END $f$;
CREATE OR REPLACE FUNCTION tsql.trunc_num(numeric) RETURNS numeric LANGUAGE sql IMMUTABLE AS 'SELECT trunc($1)';
CREATE OR REPLACE FUNCTION tsql.trunc_num(double precision) RETURNS double precision LANGUAGE sql IMMUTABLE AS 'SELECT trunc($1)';
CREATE OR REPLACE FUNCTION tsql.trunc_num(bigint) RETURNS bigint LANGUAGE sql IMMUTABLE AS 'SELECT $1';
CREATE OR REPLACE FUNCTION tsql.trunc_num(boolean) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT $1::int';
CREATE OR REPLACE FUNCTION tsql.trunc_num(text) RETURNS numeric LANGUAGE sql IMMUTABLE AS 'SELECT trunc(btrim($1)::numeric)';
CREATE OR REPLACE FUNCTION tsql.len(text) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT length(rtrim($1))';
CREATE OR REPLACE FUNCTION tsql.len(anynonarray) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT length(rtrim($1::text))';
CREATE OR REPLACE FUNCTION tsql.datalength(text) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT length($1) * 2';
CREATE OR REPLACE FUNCTION tsql.datalength(bytea) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT length($1)';
CREATE OR REPLACE FUNCTION tsql.datalength(anynonarray) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT pg_column_size($1)';
CREATE OR REPLACE FUNCTION tsql.left(text, integer) RETURNS citext LANGUAGE sql IMMUTABLE AS 'SELECT left($1, greatest($2, 0))::citext';
CREATE OR REPLACE FUNCTION tsql.left(anynonarray, integer) RETURNS citext LANGUAGE sql IMMUTABLE AS 'SELECT left($1::text, greatest($2, 0))::citext';
CREATE OR REPLACE FUNCTION tsql.right(text, integer) RETURNS citext LANGUAGE sql IMMUTABLE AS 'SELECT right($1, greatest($2, 0))::citext';
CREATE OR REPLACE FUNCTION tsql.right(anynonarray, integer) RETURNS citext LANGUAGE sql IMMUTABLE AS 'SELECT right($1::text, greatest($2, 0))::citext';
CREATE OR REPLACE FUNCTION tsql.substring(text, integer, integer) RETURNS citext LANGUAGE sql IMMUTABLE AS
  'SELECT CASE WHEN $3 < 0 THEN NULL ELSE substr($1, greatest($2, 1), greatest($3 + least($2, 1) - 1, 0)) END::citext';
CREATE OR REPLACE FUNCTION tsql.substring(bytea, integer, integer) RETURNS bytea LANGUAGE sql IMMUTABLE AS 'SELECT substr($1, greatest($2, 1), greatest($3 + least($2, 1) - 1, 0))';
CREATE OR REPLACE FUNCTION tsql.replace(text, text, text) RETURNS citext LANGUAGE sql IMMUTABLE AS
  $f$SELECT CASE WHEN $2 = '' THEN $1 ELSE regexp_replace($1, regexp_replace($2, '([\\.^$|?*+()\[\]{}])', '\\\1', 'g'), replace($3, '\', '\\'), 'gi') END::citext$f$;
CREATE OR REPLACE FUNCTION tsql.charindex(text, text, integer DEFAULT 1) RETURNS integer LANGUAGE sql IMMUTABLE AS
  'SELECT CASE WHEN $1 IS NULL OR $2 IS NULL THEN NULL WHEN strpos(substr(lower($2), greatest($3, 1)), lower($1)) = 0 THEN 0 ELSE strpos(substr(lower($2), greatest($3, 1)), lower($1)) + greatest($3, 1) - 1 END';
-- a decimal searched as text, as SQL Server converts it (CHARINDEX('%', <decimal column>))
CREATE OR REPLACE FUNCTION tsql.charindex(text, numeric, integer DEFAULT 1) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT tsql.charindex($1, $2::text, $3)';
CREATE OR REPLACE FUNCTION tsql.patindex(text, text) RETURNS integer LANGUAGE plpgsql IMMUTABLE AS $f$
DECLARE p text := $1; re text := ''; i int := 1; ch text; lead boolean; tail boolean; x text[];
BEGIN
  IF $1 IS NULL OR $2 IS NULL THEN RETURN NULL; END IF;
  lead := left(p, 1) = '%'; tail := right(p, 1) = '%';
  p := regexp_replace(regexp_replace(p, '^%+', ''), '%+$', '');
  WHILE i <= length(p) LOOP
    ch := substr(p, i, 1);
    IF ch = '%' THEN re := re || '.*?';
    ELSIF ch = '_' THEN re := re || '.';
    ELSIF ch = '[' AND strpos(substr(p, i), ']') > 0 THEN
      re := re || substr(p, i, strpos(substr(p, i), ']')); i := i + strpos(substr(p, i), ']') - 1;
    ELSE re := re || regexp_replace(ch, '([\\.^$|?*+(){}])', '\\\1');
    END IF;
    i := i + 1;
  END LOOP;
  x := regexp_match($2, CASE WHEN lead THEN '^(.*?)(' ELSE '^()(' END || re || ')' || CASE WHEN tail THEN '' ELSE '$' END, 'i');
  RETURN CASE WHEN x IS NULL THEN 0 ELSE length(x[1]) + 1 END;
END $f$;
CREATE OR REPLACE FUNCTION tsql.stuff(text, integer, integer, text) RETURNS citext LANGUAGE sql IMMUTABLE AS
  'SELECT CASE WHEN $2 < 1 OR $2 > length($1) + 1 OR $3 < 0 THEN NULL ELSE overlay($1 placing coalesce($4, '''') from $2 for $3) END::citext';
CREATE OR REPLACE FUNCTION tsql.quotename(text, text DEFAULT '[') RETURNS citext LANGUAGE sql IMMUTABLE AS $f$
  SELECT CASE $2 WHEN '[' THEN '[' || replace($1, ']', ']]') || ']' WHEN ']' THEN '[' || replace($1, ']', ']]') || ']'
                 WHEN '""' THEN '""' || replace($1, '""', '""""') || '""' WHEN '''' THEN '''' || replace($1, '''', '''''') || '''' END::citext $f$;
CREATE OR REPLACE FUNCTION tsql.str(double precision, integer DEFAULT 10, integer DEFAULT 0) RETURNS citext LANGUAGE sql IMMUTABLE AS
  'SELECT lpad(round($1::numeric, $3)::text, $2)::citext';
CREATE OR REPLACE FUNCTION tsql.round(numeric, integer, integer DEFAULT 0) RETURNS numeric LANGUAGE sql IMMUTABLE AS
  'SELECT CASE WHEN $3 = 0 THEN round($1, $2) ELSE trunc($1, $2) END';
CREATE OR REPLACE FUNCTION tsql.round(double precision, integer, integer DEFAULT 0) RETURNS double precision LANGUAGE sql IMMUTABLE AS
  'SELECT (CASE WHEN $3 = 0 THEN round($1::numeric, $2) ELSE trunc($1::numeric, $2) END)::double precision';
CREATE OR REPLACE FUNCTION tsql.isnumeric(text) RETURNS integer LANGUAGE sql IMMUTABLE AS
  $f$SELECT CASE WHEN btrim($1) ~ '^[+-]?([0-9]+\.?[0-9]*|\.[0-9]+)([eE][+-]?[0-9]+)?$' THEN 1 ELSE 0 END$f$;
-- a value of a UNION column that another branch gives as a number: text converts as above, a number stays as it is
CREATE OR REPLACE FUNCTION tsql.num(anyelement) RETURNS anyelement LANGUAGE sql IMMUTABLE AS 'SELECT $1';
CREATE OR REPLACE FUNCTION tsql.num(citext) RETURNS numeric LANGUAGE sql IMMUTABLE STRICT AS 'SELECT tsql.num(CAST($1 AS text))';
-- a bit converts to int there (int is above bit in precedence)
CREATE OR REPLACE FUNCTION tsql.num(boolean) RETURNS integer LANGUAGE sql IMMUTABLE STRICT AS 'SELECT CAST($1 AS integer)';
CREATE OR REPLACE FUNCTION tsql.isdate(text) RETURNS integer LANGUAGE plpgsql IMMUTABLE AS $f$
BEGIN IF $1 IS NULL OR btrim($1) = '' THEN RETURN 0; END IF; PERFORM $1::timestamp; RETURN 1; EXCEPTION WHEN others THEN RETURN 0; END $f$;
CREATE OR REPLACE FUNCTION tsql.try_cast(text, anyelement) RETURNS anyelement LANGUAGE plpgsql IMMUTABLE AS $f$
DECLARE r alias for $0;
BEGIN
  IF $1 IS NULL THEN RETURN NULL; END IF;
  EXECUTE format('SELECT CAST(%L AS %s)', btrim($1), pg_typeof($2)) INTO r;
  RETURN r;
EXCEPTION WHEN others THEN RETURN NULL;
END $f$;
CREATE OR REPLACE FUNCTION tsql.hashbytes(text, text) RETURNS bytea LANGUAGE sql IMMUTABLE AS $f$
  SELECT CASE upper($1) WHEN 'MD5' THEN decode(md5(convert_to($2, 'UTF16LE')), 'hex') WHEN 'SHA2_512' THEN sha512(convert_to($2, 'UTF8')) ELSE sha256(convert_to($2, 'UTF8')) END $f$;

CREATE OR REPLACE FUNCTION tsql.hashbytes(text, bytea) RETURNS bytea LANGUAGE sql IMMUTABLE AS $f$
  SELECT CASE upper($1) WHEN 'MD5' THEN decode(md5($2), 'hex') WHEN 'SHA2_512' THEN sha512($2) ELSE sha256($2) END $f$;
-- CONVERT(uniqueidentifier, binary): the first 16 bytes (zeros after a shorter value), its first three groups little-endian as SQL Server reads them
CREATE OR REPLACE FUNCTION tsql.bytea_uuid(bytea) RETURNS uuid LANGUAGE sql IMMUTABLE STRICT AS $f$
  SELECT encode(substr(b, 4, 1) || substr(b, 3, 1) || substr(b, 2, 1) || substr(b, 1, 1) || substr(b, 6, 1) || substr(b, 5, 1)
                || substr(b, 8, 1) || substr(b, 7, 1) || substr(b, 9, 8), 'hex')::uuid
    FROM (SELECT $1 || '\x00000000000000000000000000000000'::bytea AS b) x $f$;
DROP CAST IF EXISTS (bytea AS uuid);
CREATE CAST (bytea AS uuid) WITH FUNCTION tsql.bytea_uuid(bytea);
-- a time stored into a datetime column converts as SQL Server converts it: on 1900-01-01
CREATE OR REPLACE FUNCTION tsql.time_timestamp(time) RETURNS timestamp LANGUAGE sql IMMUTABLE STRICT AS $f$SELECT DATE '1900-01-01' + $1$f$;
DROP CAST IF EXISTS (time AS timestamp);
CREATE CAST (time AS timestamp) WITH FUNCTION tsql.time_timestamp(time) AS ASSIGNMENT;
CREATE OR REPLACE FUNCTION tsql.crypt_gen_random(integer) RETURNS bytea LANGUAGE sql VOLATILE AS
  $f$SELECT decode(string_agg(lpad(to_hex(floor(random() * 256)::int), 2, '0'), ''), 'hex') FROM generate_series(1, $1)$f$;
-- (no sequence: SCOPE_IDENTITY() is PostgreSQL's lastval(), which a rowversion default must not move)
CREATE OR REPLACE FUNCTION tsql.next_rowversion() RETURNS bytea LANGUAGE sql VOLATILE AS
  $f$SELECT substr(decode(md5(random()::text || clock_timestamp()::text || txid_current()::text), 'hex'), 1, 8)$f$;
CREATE OR REPLACE FUNCTION tsql.bump_rowversion() RETURNS trigger LANGUAGE plpgsql AS $f$
BEGIN
  NEW := jsonb_populate_record(NEW, jsonb_build_object(TG_ARGV[0], '\x' || encode(tsql.next_rowversion(), 'hex')));
  RETURN NEW;
END $f$;

-- dates (datepart names already normalised by the generator)
CREATE OR REPLACE FUNCTION tsql.dateadd(text, double precision, timestamp) RETURNS timestamp LANGUAGE sql IMMUTABLE AS $f$
  SELECT CASE $1 WHEN 'year' THEN $3 + trunc($2)::int * interval '1 year' WHEN 'quarter' THEN $3 + trunc($2)::int * interval '3 months'
    WHEN 'month' THEN $3 + trunc($2)::int * interval '1 month' WHEN 'week' THEN $3 + trunc($2)::int * interval '7 days'
    WHEN 'hour' THEN $3 + trunc($2) * interval '1 hour' WHEN 'minute' THEN $3 + trunc($2) * interval '1 minute'
    WHEN 'second' THEN $3 + trunc($2) * interval '1 second' WHEN 'millisecond' THEN $3 + trunc($2) * interval '1 millisecond'
    WHEN 'microsecond' THEN $3 + trunc($2) * interval '1 microsecond' WHEN 'nanosecond' THEN $3
    ELSE $3 + trunc($2)::int * interval '1 day' END $f$;
CREATE OR REPLACE FUNCTION tsql.dateadd(text, double precision, date) RETURNS date LANGUAGE sql IMMUTABLE AS
  'SELECT tsql.dateadd($1, $2, $3::timestamp)::date';
CREATE OR REPLACE FUNCTION tsql.dateadd(text, double precision, timestamptz) RETURNS timestamptz LANGUAGE sql STABLE AS
  'SELECT tsql.dateadd($1, $2, $3::timestamp)::timestamptz';
CREATE OR REPLACE FUNCTION tsql.datepart(text, timestamp) RETURNS integer LANGUAGE sql IMMUTABLE AS $f$
  SELECT CASE $1 WHEN 'weekday' THEN extract(dow FROM $2)::int + 1 WHEN 'dayofyear' THEN extract(doy FROM $2)::int
    WHEN 'week' THEN ((extract(doy FROM $2)::int + extract(dow FROM date_trunc('year', $2))::int - 1) / 7) + 1
    WHEN 'iso_week' THEN extract(week FROM $2)::int WHEN 'millisecond' THEN (extract(microseconds FROM $2)::int / 1000) % 1000
    WHEN 'microsecond' THEN extract(microseconds FROM $2)::int % 1000000 WHEN 'nanosecond' THEN (extract(microseconds FROM $2)::int % 1000000) * 1000
    WHEN 'second' THEN floor(extract(second FROM $2))::int
    ELSE date_part($1, $2)::int END $f$;
CREATE OR REPLACE FUNCTION tsql.datepart(text, time) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT tsql.datepart($1, ''1900-01-01''::date + $2)';
CREATE OR REPLACE FUNCTION tsql.datename(text, timestamp) RETURNS citext LANGUAGE sql IMMUTABLE AS $f$
  SELECT CASE $1 WHEN 'month' THEN to_char($2, 'FMMonth') WHEN 'weekday' THEN to_char($2, 'FMDay') ELSE tsql.datepart($1, $2)::text END::citext $f$;
CREATE OR REPLACE FUNCTION tsql.datediff(text, timestamp, timestamp) RETURNS integer LANGUAGE sql IMMUTABLE AS $f$
  SELECT CASE $1
    WHEN 'year' THEN extract(year FROM $3)::int - extract(year FROM $2)::int
    WHEN 'quarter' THEN (extract(year FROM $3)::int * 4 + extract(quarter FROM $3)::int) - (extract(year FROM $2)::int * 4 + extract(quarter FROM $2)::int)
    WHEN 'month' THEN (extract(year FROM $3)::int * 12 + extract(month FROM $3)::int) - (extract(year FROM $2)::int * 12 + extract(month FROM $2)::int)
    WHEN 'week' THEN ((($3::date - extract(dow FROM $3)::int) - ($2::date - extract(dow FROM $2)::int)) / 7)
    WHEN 'hour' THEN ((extract(epoch FROM date_trunc('hour', $3)) - extract(epoch FROM date_trunc('hour', $2))) / 3600)::int
    WHEN 'minute' THEN ((extract(epoch FROM date_trunc('minute', $3)) - extract(epoch FROM date_trunc('minute', $2))) / 60)::int
    WHEN 'second' THEN (extract(epoch FROM date_trunc('second', $3)) - extract(epoch FROM date_trunc('second', $2)))::int
    WHEN 'millisecond' THEN (extract(epoch FROM date_trunc('milliseconds', $3)) * 1000 - extract(epoch FROM date_trunc('milliseconds', $2)) * 1000)::int
    ELSE $3::date - $2::date END $f$;
CREATE OR REPLACE FUNCTION tsql.datediff(text, time, time) RETURNS integer LANGUAGE sql IMMUTABLE AS
  'SELECT tsql.datediff($1, ''1900-01-01''::date + $2, ''1900-01-01''::date + $3)';
CREATE OR REPLACE FUNCTION tsql.datediff(text, timestamp, time) RETURNS integer LANGUAGE sql IMMUTABLE AS
  'SELECT tsql.datediff($1, $2, ''1900-01-01''::date + $3)';
CREATE OR REPLACE FUNCTION tsql.datediff(text, time, timestamp) RETURNS integer LANGUAGE sql IMMUTABLE AS
  'SELECT tsql.datediff($1, ''1900-01-01''::date + $2, $3)';
CREATE OR REPLACE FUNCTION tsql.eomonth(timestamp, integer DEFAULT 0) RETURNS date LANGUAGE sql IMMUTABLE AS
  'SELECT (date_trunc(''month'', $1) + ($2 + 1) * interval ''1 month'' - interval ''1 day'')::date';
-- text -> datetime as SQL Server reads it (style 103/104/105 day first, 101/110 month first, else ISO/US forms).
CREATE OR REPLACE FUNCTION tsql.to_datetime(text, integer DEFAULT 0) RETURNS timestamp LANGUAGE plpgsql STABLE AS $f$
DECLARE s text := btrim($1);
BEGIN
  IF s IS NULL THEN RETURN NULL; END IF;
  IF s = '' THEN RETURN '1900-01-01'::timestamp; END IF;
  IF $2 IN (103, 104, 105, 3, 4, 5) THEN
    RETURN to_timestamp(s, 'DD/MM/YYYY HH24:MI:SS')::timestamp;
  ELSIF $2 = 112 THEN RETURN to_date(s, 'YYYYMMDD')::timestamp;
  END IF;
  RETURN s::timestamp;
END $f$;
-- A date held as text (an nvarchar column) in DATEDIFF is read as SQL Server converts it implicitly.
CREATE OR REPLACE FUNCTION tsql.datediff(text, citext, timestamp) RETURNS integer LANGUAGE sql STABLE AS
  'SELECT tsql.datediff($1, tsql.to_datetime($2::text, 0), $3)';
CREATE OR REPLACE FUNCTION tsql.datediff(text, timestamp, citext) RETURNS integer LANGUAGE sql STABLE AS
  'SELECT tsql.datediff($1, $2, tsql.to_datetime($3::text, 0))';
CREATE OR REPLACE FUNCTION tsql.datediff(text, citext, citext) RETURNS integer LANGUAGE sql STABLE AS
  'SELECT tsql.datediff($1, tsql.to_datetime($2::text, 0), tsql.to_datetime($3::text, 0))';
-- anything -> text as CONVERT(nvarchar, x[, style]) gives it.
CREATE OR REPLACE FUNCTION tsql.to_text(anynonarray, integer DEFAULT NULL) RETURNS citext LANGUAGE plpgsql STABLE AS $f$
DECLARE t regtype := pg_typeof($1); d timestamp;
BEGIN
  IF $1 IS NULL THEN RETURN NULL; END IF;
  IF t = 'boolean'::regtype THEN RETURN CASE WHEN $1::text::boolean THEN '1' ELSE '0' END; END IF;
  IF t = 'uuid'::regtype THEN RETURN upper($1::text); END IF;
  IF t IN ('timestamp without time zone'::regtype, 'date'::regtype, 'timestamp with time zone'::regtype) THEN
    d := $1::text::timestamp;
    RETURN CASE coalesce($2, CASE WHEN t = 'date'::regtype THEN 23 ELSE 0 END)
      WHEN 101 THEN to_char(d, 'MM/DD/YYYY') WHEN 1 THEN to_char(d, 'MM/DD/YY')
      WHEN 103 THEN to_char(d, 'DD/MM/YYYY') WHEN 3 THEN to_char(d, 'DD/MM/YY')
      WHEN 104 THEN to_char(d, 'DD.MM.YYYY') WHEN 105 THEN to_char(d, 'DD-MM-YYYY') WHEN 110 THEN to_char(d, 'MM-DD-YYYY')
      WHEN 111 THEN to_char(d, 'YYYY/MM/DD') WHEN 112 THEN to_char(d, 'YYYYMMDD') WHEN 23 THEN to_char(d, 'YYYY-MM-DD')
      WHEN 108 THEN to_char(d, 'HH24:MI:SS') WHEN 8 THEN to_char(d, 'HH24:MI:SS') WHEN 114 THEN to_char(d, 'HH24:MI:SS:MS')
      WHEN 120 THEN to_char(d, 'YYYY-MM-DD HH24:MI:SS') WHEN 20 THEN to_char(d, 'YYYY-MM-DD HH24:MI:SS')
      WHEN 121 THEN to_char(d, 'YYYY-MM-DD HH24:MI:SS.MS') WHEN 21 THEN to_char(d, 'YYYY-MM-DD HH24:MI:SS.MS')
      WHEN 126 THEN to_char(d, 'YYYY-MM-DD""T""HH24:MI:SS.MS') WHEN 127 THEN to_char(d, 'YYYY-MM-DD""T""HH24:MI:SS.MS')
      WHEN 2 THEN to_char(d, 'YY.MM.DD') WHEN 102 THEN to_char(d, 'YYYY.MM.DD')
      ELSE to_char(d, 'Mon FMDD YYYY FMHH12:MIAM') END;
  END IF;
  IF t = 'time without time zone'::regtype THEN RETURN $1::text; END IF;
  -- CONVERT(varchar, binary, 1|2): hex digits (with 0x for style 1)
  IF t = 'bytea'::regtype AND $2 IN (1, 2) THEN RETURN CASE $2 WHEN 1 THEN '0x' ELSE '' END || upper(encode($1::text::bytea, 'hex')); END IF;
  IF t = 'bytea'::regtype THEN RETURN convert_from($1::text::bytea, 'UTF8'); END IF;
  RETURN $1::text;
END $f$;
CREATE OR REPLACE FUNCTION tsql.to_text(text, integer DEFAULT NULL) RETURNS citext LANGUAGE sql IMMUTABLE AS 'SELECT $1::citext';
CREATE OR REPLACE FUNCTION tsql.format(anynonarray, text, text DEFAULT NULL) RETURNS citext LANGUAGE plpgsql STABLE AS $f$
DECLARE t regtype := pg_typeof($1); f text := $2; n numeric; p int;
BEGIN
  IF $1 IS NULL THEN RETURN NULL; END IF;
  IF t IN ('timestamp without time zone'::regtype, 'date'::regtype, 'timestamp with time zone'::regtype) THEN
    f := replace(replace(replace(replace(replace(replace(replace(f, 'yyyy', 'YYYY'), 'yy', 'YY'), 'dd', 'DD'), 'HH', 'HH24'), 'hh', 'HH12'), 'mm', 'MI'), 'ss', 'SS');
    f := replace(replace(f, 'MM', 'MM'), 'tt', 'AM');
    RETURN to_char($1::text::timestamp, f);
  END IF;
  n := $1::text::numeric;
  IF f ~* '^[NF][0-9]*$' THEN
    p := coalesce(nullif(substr(f, 2), '')::int, 2);
    IF upper(left(f, 1)) = 'N' THEN RETURN btrim(to_char(round(n, p), 'FM999,999,999,999,999,990' || CASE WHEN p > 0 THEN '.' || repeat('0', p) ELSE '' END)); END IF;
    RETURN round(n, p)::text;
  END IF;
  IF f ~ '^[0#,.]+$' THEN RETURN btrim(to_char(n, 'FM' || replace(replace(f, '#', '9'), ',', ','))); END IF;
  RETURN n::text;
END $f$;

-- identity
CREATE OR REPLACE FUNCTION tsql.scope_identity() RETURNS numeric(38,0) LANGUAGE plpgsql VOLATILE AS $f$
BEGIN RETURN lastval(); EXCEPTION WHEN others THEN RETURN NULL; END $f$;
CREATE OR REPLACE FUNCTION tsql.identity_sequence(text) RETURNS text LANGUAGE sql STABLE AS $f$
  SELECT pg_get_serial_sequence(c.oid::regclass::text, a.attname)
    FROM pg_class c JOIN pg_attribute a ON a.attrelid = c.oid AND a.attidentity <> ''
   WHERE c.oid = tsql.object_id($1) LIMIT 1 $f$;
CREATE OR REPLACE FUNCTION tsql.ident_current(text) RETURNS numeric(38,0) LANGUAGE plpgsql VOLATILE AS $f$
DECLARE s text := tsql.identity_sequence($1); v bigint;
BEGIN IF s IS NULL THEN RETURN NULL; END IF; EXECUTE 'SELECT last_value FROM ' || s INTO v; RETURN v; END $f$;
CREATE OR REPLACE FUNCTION tsql.reseed_identity(text) RETURNS void LANGUAGE plpgsql VOLATILE AS $f$
DECLARE s text := tsql.identity_sequence($1); c text; t regclass; m bigint;
BEGIN
  IF s IS NULL THEN RETURN; END IF;
  SELECT a.attname, a.attrelid::regclass INTO c, t FROM pg_attribute a WHERE a.attrelid = tsql.object_id($1) AND a.attidentity <> '';
  EXECUTE format('SELECT max(%I) FROM %s', c, t) INTO m;
  IF m IS NOT NULL THEN PERFORM setval(s, greatest(m, (SELECT last_value FROM pg_sequences WHERE format('%I.%I', schemaname, sequencename) = s OR sequencename = s))); END IF;
END $f$;
CREATE OR REPLACE FUNCTION tsql.checkident(text, bigint) RETURNS void LANGUAGE plpgsql VOLATILE AS $f$
DECLARE s text := tsql.identity_sequence($1);
BEGIN
  IF s IS NULL THEN RAISE EXCEPTION 'Cannot find a table or object with the name ""%"". Check the system catalog.', $1; END IF;
  IF $2 IS NULL THEN PERFORM tsql.reseed_identity($1);
  ELSIF $2 = 0 AND NOT EXISTS (SELECT 1 FROM pg_sequences WHERE format('%I.%I', schemaname, sequencename) = s AND last_value IS NOT NULL) THEN PERFORM setval(s, 1, false);
  ELSE PERFORM setval(s, $2); END IF;
END $f$;

-- names: 'a', '[dbo].[a]', 'db.dbo.a', 'tempdb..#t' -> {db, schema, name}, unquoted and lower-cased
CREATE OR REPLACE FUNCTION tsql.parse_name(text) RETURNS text[] LANGUAGE plpgsql IMMUTABLE AS $f$
DECLARE parts text[] := '{}'; cur text := ''; i int := 1; ch text; q text := NULL;
BEGIN
  IF $1 IS NULL THEN RETURN NULL; END IF;
  WHILE i <= length($1) LOOP
    ch := substr($1, i, 1);
    IF q IS NOT NULL THEN
      IF ch = q THEN
        IF substr($1, i + 1, 1) = q THEN cur := cur || ch; i := i + 1; ELSE q := NULL; END IF;
      ELSE cur := cur || ch; END IF;
    ELSIF ch = '[' THEN q := ']';
    ELSIF ch = '""' THEN q := '""';
    ELSIF ch = '.' THEN parts := parts || cur; cur := '';
    ELSE cur := cur || ch; END IF;
    i := i + 1;
  END LOOP;
  parts := parts || btrim(cur);
  WHILE array_length(parts, 1) < 3 LOOP parts := array_prepend(''::text, parts); END LOOP;
  RETURN ARRAY[lower(parts[array_length(parts, 1) - 2]), lower(parts[array_length(parts, 1) - 1]), lower(parts[array_length(parts, 1)])];
END $f$;
CREATE OR REPLACE FUNCTION tsql.sid(oid) RETURNS integer LANGUAGE sql STABLE AS $f$
  SELECT CASE nspname WHEN 'dbo' THEN 1 WHEN 'tsql_information_schema' THEN 3 WHEN 'sys' THEN 4 ELSE oid::int END FROM pg_namespace WHERE oid = $1 $f$;
CREATE OR REPLACE FUNCTION tsql.schema_id(text) RETURNS integer LANGUAGE sql STABLE AS $f$
  SELECT tsql.sid(oid) FROM pg_namespace WHERE nspname = CASE lower(coalesce($1, 'dbo')) WHEN 'information_schema' THEN 'tsql_information_schema' ELSE lower(coalesce($1, 'dbo')) END $f$;
CREATE OR REPLACE FUNCTION tsql.schema_name(integer) RETURNS citext LANGUAGE sql STABLE AS $f$
  SELECT CASE nspname WHEN 'tsql_information_schema' THEN 'INFORMATION_SCHEMA' ELSE nspname END::citext FROM pg_namespace WHERE tsql.sid(oid) = coalesce($1, 1) $f$;

-- stored procedures and functions kept by the batch runner as T-SQL text (object_id from 1000000000 up)
CREATE TABLE IF NOT EXISTS tsql.modules (
  object_id integer GENERATED BY DEFAULT AS IDENTITY (START WITH 1000000000) PRIMARY KEY,
  schema_name citext NOT NULL DEFAULT 'dbo', name citext NOT NULL, type varchar(2) NOT NULL DEFAULT 'P',
  definition text, create_date timestamp(3) NOT NULL DEFAULT statement_timestamp(), modify_date timestamp(3) NOT NULL DEFAULT statement_timestamp(),
  UNIQUE (schema_name, name));
CREATE TABLE IF NOT EXISTS tsql.extended_properties (
  class integer NOT NULL DEFAULT 1, major_id integer NOT NULL, minor_id integer NOT NULL DEFAULT 0, name citext NOT NULL, value text,
  PRIMARY KEY (class, major_id, minor_id, name));
-- a view's T-SQL text as written (sys.sql_modules)
CREATE TABLE IF NOT EXISTS tsql.view_text (oid oid PRIMARY KEY, definition text);
-- database roles and users, their members and the permissions granted to them (GRANT/DENY/REVOKE)
CREATE TABLE IF NOT EXISTS tsql.principals (principal_id integer GENERATED BY DEFAULT AS IDENTITY (START WITH 5) PRIMARY KEY, name citext NOT NULL UNIQUE, type char(1) NOT NULL);
CREATE TABLE IF NOT EXISTS tsql.role_members (role_name citext NOT NULL, member_name citext NOT NULL, PRIMARY KEY (role_name, member_name));
CREATE TABLE IF NOT EXISTS tsql.permissions (class smallint NOT NULL, major_id integer NOT NULL, grantee citext NOT NULL, permission_name citext NOT NULL,
  state char(1) NOT NULL, PRIMARY KEY (class, major_id, grantee, permission_name));
CREATE TABLE IF NOT EXISTS tsql.session_context (pid integer NOT NULL, key citext NOT NULL, value text, PRIMARY KEY (pid, key));

CREATE OR REPLACE FUNCTION tsql.object_id(text, text DEFAULT NULL) RETURNS integer LANGUAGE plpgsql STABLE AS $f$
DECLARE p text[] := tsql.parse_name($1); s text; n text; ty text := upper(btrim(coalesce($2, ''))); r integer;
BEGIN
  IF p IS NULL OR p[3] = '' THEN RETURN NULL; END IF;
  n := p[3];
  IF left(n, 1) = '#' THEN
    SELECT c.oid::int INTO r FROM pg_class c WHERE c.relnamespace = pg_my_temp_schema() AND c.relname = n AND c.relkind IN ('r', 'p', 'v');
    RETURN r;
  END IF;
  s := coalesce(nullif(p[2], ''), 'dbo');
  IF s = 'information_schema' THEN s := 'tsql_information_schema'; END IF;
  IF ty IN ('', 'U', 'V', 'S', 'IT') THEN
    SELECT c.oid::int INTO r FROM pg_class c JOIN pg_namespace ns ON ns.oid = c.relnamespace
     WHERE ns.nspname = s AND c.relname = n
       AND (ty = '' AND c.relkind IN ('r', 'p', 'v', 'm', 'f', 'S') OR ty = 'U' AND c.relkind IN ('r', 'p') OR ty IN ('V', 'S') AND c.relkind IN ('v', 'm'));
    IF r IS NOT NULL OR ty <> '' THEN RETURN r; END IF;
  END IF;
  IF ty IN ('', 'P', 'PC', 'X', 'FN', 'IF', 'TF', 'FS', 'FT', 'TR') THEN
    SELECT m.object_id INTO r FROM tsql.modules m WHERE m.schema_name = s AND m.name = n AND (ty = '' OR m.type = ty OR ty = 'P' AND m.type = 'PC');
    IF r IS NOT NULL THEN RETURN r; END IF;
  END IF;
  IF ty IN ('', 'FN', 'IF', 'TF') THEN
    SELECT f.oid::int INTO r FROM pg_proc f JOIN pg_namespace ns ON ns.oid = f.pronamespace WHERE ns.nspname = s AND f.proname = n LIMIT 1;
    IF r IS NOT NULL THEN RETURN r; END IF;
  END IF;
  IF ty IN ('', 'PK', 'UQ', 'F', 'C', 'D') THEN
    SELECT k.oid::int INTO r FROM pg_constraint k JOIN pg_namespace ns ON ns.oid = k.connamespace
     WHERE ns.nspname = s AND k.conname = n AND (ty = '' OR ty = 'PK' AND k.contype = 'p' OR ty = 'UQ' AND k.contype = 'u' OR ty = 'F' AND k.contype = 'f' OR ty = 'C' AND k.contype = 'c') LIMIT 1;
    IF r IS NOT NULL THEN RETURN r; END IF;
  END IF;
  IF ty IN ('', 'TR') THEN
    SELECT t.oid::int INTO r FROM pg_trigger t JOIN pg_class c ON c.oid = t.tgrelid JOIN pg_namespace ns ON ns.oid = c.relnamespace
     WHERE ns.nspname = s AND t.tgname = n AND NOT t.tgisinternal LIMIT 1;
  END IF;
  IF r IS NULL AND ty IN ('', 'SP') THEN
    SELECT min(p.oid)::int INTO r FROM pg_policy p WHERE p.polname = lower(n);
  END IF;
  RETURN r;
END $f$;
CREATE OR REPLACE FUNCTION tsql.object_name(integer) RETURNS citext LANGUAGE sql STABLE AS $f$
  SELECT coalesce((SELECT coalesce(obj_description(c.oid, 'pg_class'), c.relname) FROM pg_class c WHERE c.oid = $1::oid),
                  (SELECT name FROM tsql.modules WHERE object_id = $1),
                  (SELECT conname FROM pg_constraint WHERE oid = $1::oid),
                  (SELECT proname FROM pg_proc WHERE oid = $1::oid))::citext $f$;
CREATE OR REPLACE FUNCTION tsql.object_schema_name(integer) RETURNS citext LANGUAGE sql STABLE AS $f$
  SELECT coalesce((SELECT tsql.schema_name(tsql.sid(c.relnamespace)) FROM pg_class c WHERE c.oid = $1::oid),
                  (SELECT schema_name FROM tsql.modules WHERE object_id = $1)) $f$;
-- a column's declared T-SQL type (kept in its comment by the generator), else one read from its PostgreSQL type
CREATE OR REPLACE FUNCTION tsql.column_type(oid, smallint) RETURNS text LANGUAGE sql STABLE AS $f$
  SELECT coalesce(nullif(split_part(col_description($1, $2), E'\t', 2), ''),
    (SELECT CASE format_type(a.atttypid, a.atttypmod)
       WHEN 'boolean' THEN 'bit' WHEN 'integer' THEN 'int' WHEN 'smallint' THEN 'smallint' WHEN 'bigint' THEN 'bigint'
       WHEN 'citext' THEN 'nvarchar(max)' WHEN 'text' THEN 'nvarchar(max)' WHEN 'uuid' THEN 'uniqueidentifier' WHEN 'bytea' THEN 'varbinary(max)'
       WHEN 'date' THEN 'date' WHEN 'double precision' THEN 'float' WHEN 'real' THEN 'real' WHEN 'timestamp with time zone' THEN 'datetimeoffset'
       ELSE CASE WHEN a.atttypid = 'timestamp'::regtype THEN 'datetime' WHEN a.atttypid = 'time'::regtype THEN 'time'
                 WHEN a.atttypid = 'numeric'::regtype THEN 'decimal(' || coalesce(((a.atttypmod - 4) >> 16)::text, '38') || ',' || coalesce(((a.atttypmod - 4) & 65535)::text, '0') || ')'
                 ELSE 'sql_variant' END END
     FROM pg_attribute a WHERE a.attrelid = $1 AND a.attnum = $2)) $f$;
CREATE OR REPLACE FUNCTION tsql.type_base(text) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT split_part($1, ''('', 1)';
CREATE OR REPLACE FUNCTION tsql.type_arg(text, integer) RETURNS text LANGUAGE sql IMMUTABLE AS
  $f$SELECT nullif(btrim(split_part(rtrim(split_part($1, '(', 2), ')'), ',', $2)), '')$f$;
CREATE OR REPLACE FUNCTION tsql.type_length(text) RETURNS smallint LANGUAGE sql IMMUTABLE AS $f$
  SELECT (CASE tsql.type_base($1)
    WHEN 'nvarchar' THEN CASE WHEN tsql.type_arg($1, 1) = 'max' THEN -1 ELSE 2 * coalesce(tsql.type_arg($1, 1), '1')::int END
    WHEN 'nchar' THEN 2 * coalesce(tsql.type_arg($1, 1), '1')::int
    WHEN 'varchar' THEN CASE WHEN tsql.type_arg($1, 1) = 'max' THEN -1 ELSE coalesce(tsql.type_arg($1, 1), '1')::int END
    WHEN 'varbinary' THEN CASE WHEN tsql.type_arg($1, 1) = 'max' THEN -1 ELSE coalesce(tsql.type_arg($1, 1), '1')::int END
    WHEN 'char' THEN coalesce(tsql.type_arg($1, 1), '1')::int WHEN 'binary' THEN coalesce(tsql.type_arg($1, 1), '1')::int
    WHEN 'sysname' THEN 256 WHEN 'text' THEN 16 WHEN 'ntext' THEN 16 WHEN 'image' THEN 16 WHEN 'xml' THEN -1 WHEN 'sql_variant' THEN 8016
    WHEN 'bit' THEN 1 WHEN 'tinyint' THEN 1 WHEN 'smallint' THEN 2 WHEN 'int' THEN 4 WHEN 'bigint' THEN 8
    WHEN 'money' THEN 8 WHEN 'smallmoney' THEN 4 WHEN 'float' THEN 8 WHEN 'real' THEN 4
    WHEN 'datetime' THEN 8 WHEN 'smalldatetime' THEN 4 WHEN 'datetime2' THEN 8 WHEN 'date' THEN 3 WHEN 'time' THEN 5 WHEN 'datetimeoffset' THEN 10
    WHEN 'uniqueidentifier' THEN 16 WHEN 'timestamp' THEN 8 WHEN 'rowversion' THEN 8
    WHEN 'decimal' THEN CASE WHEN coalesce(tsql.type_arg($1, 1), '18')::int <= 9 THEN 5 WHEN coalesce(tsql.type_arg($1, 1), '18')::int <= 19 THEN 9 WHEN coalesce(tsql.type_arg($1, 1), '18')::int <= 28 THEN 13 ELSE 17 END
    WHEN 'numeric' THEN CASE WHEN coalesce(tsql.type_arg($1, 1), '18')::int <= 9 THEN 5 WHEN coalesce(tsql.type_arg($1, 1), '18')::int <= 19 THEN 9 WHEN coalesce(tsql.type_arg($1, 1), '18')::int <= 28 THEN 13 ELSE 17 END
    ELSE 8 END)::smallint $f$;
CREATE OR REPLACE FUNCTION tsql.col_length(text, text) RETURNS smallint LANGUAGE sql STABLE AS $f$
  SELECT tsql.type_length(tsql.column_type(a.attrelid, a.attnum)) FROM pg_attribute a
   WHERE a.attrelid = tsql.object_id($1)::oid AND a.attname = lower($2) AND a.attnum > 0 AND NOT a.attisdropped $f$;
CREATE OR REPLACE FUNCTION tsql.col_name(integer, integer) RETURNS citext LANGUAGE sql STABLE AS $f$
  SELECT coalesce(nullif(split_part(col_description(a.attrelid, a.attnum), E'\t', 1), ''), a.attname)::citext FROM pg_attribute a
   WHERE a.attrelid = $1::oid AND a.attnum = $2 AND NOT a.attisdropped $f$;
CREATE OR REPLACE FUNCTION tsql.columnproperty(integer, text, text) RETURNS integer LANGUAGE sql STABLE AS $f$
  SELECT CASE lower($3) WHEN 'isidentity' THEN (a.attidentity <> '')::int WHEN 'allowsnull' THEN (NOT a.attnotnull)::int
    WHEN 'iscomputed' THEN (a.attgenerated <> '')::int WHEN 'precision' THEN coalesce(tsql.type_arg(tsql.column_type(a.attrelid, a.attnum), 1), '0')::int END
    FROM pg_attribute a WHERE a.attrelid = $1::oid AND a.attname = lower($2) AND NOT a.attisdropped $f$;
CREATE OR REPLACE FUNCTION tsql.objectproperty(integer, text) RETURNS integer LANGUAGE sql STABLE AS $f$
  SELECT CASE lower($2) WHEN 'isusertable' THEN (c.relkind IN ('r', 'p'))::int WHEN 'isview' THEN (c.relkind = 'v')::int
    WHEN 'istable' THEN (c.relkind IN ('r', 'p'))::int WHEN 'tablehasidentity' THEN (EXISTS (SELECT 1 FROM pg_attribute a WHERE a.attrelid = c.oid AND a.attidentity <> ''))::int
    WHEN 'tablehasprimarykey' THEN (EXISTS (SELECT 1 FROM pg_constraint k WHERE k.conrelid = c.oid AND k.contype = 'p'))::int
    WHEN 'ismsshipped' THEN 0 ELSE NULL END FROM pg_class c WHERE c.oid = $1::oid $f$;
CREATE OR REPLACE FUNCTION tsql.type_name(integer) RETURNS citext LANGUAGE sql STABLE AS 'SELECT name FROM sys.types WHERE user_type_id = $1';
CREATE OR REPLACE FUNCTION tsql.drop_constraint(text, text, boolean) RETURNS void LANGUAGE plpgsql VOLATILE AS $f$
DECLARE t regclass := tsql.object_id($1)::oid::regclass;
BEGIN
  IF EXISTS (SELECT 1 FROM pg_constraint WHERE conrelid = t AND conname = lower($2)) THEN
    EXECUTE format('ALTER TABLE %s DROP CONSTRAINT %I', t, lower($2));
  ELSIF NOT $3 AND NOT EXISTS (SELECT 1 FROM sys.default_constraints d WHERE d.parent_object_id = t::oid::int AND d.name = $2) THEN
    RAISE EXCEPTION '""%"" is not a constraint.', $2 USING ERRCODE = '42704';
  ELSE
    EXECUTE (SELECT format('ALTER TABLE %s ALTER COLUMN %I DROP DEFAULT', t, a.attname) FROM sys.default_constraints d
               JOIN pg_attribute a ON a.attrelid = t AND a.attnum = d.parent_column_id WHERE d.parent_object_id = t::oid::int AND d.name = $2 UNION ALL SELECT 'SELECT 1' LIMIT 1);
  END IF;
END $f$;

CREATE OR REPLACE FUNCTION tsql.name_default(text, text, text) RETURNS void LANGUAGE plpgsql VOLATILE AS $f$
DECLARE t regclass := $1::regclass; n smallint; d text;
BEGIN
  SELECT attnum INTO n FROM pg_attribute WHERE attrelid = t AND attname = lower($2);
  d := coalesce(col_description(t, n), $2 || E'\t');
  EXECUTE format('COMMENT ON COLUMN %s.%I IS %L', t, lower($2), split_part(d, E'\t', 1) || E'\t' || split_part(d, E'\t', 2) || E'\t' || $3);
END $f$;

-- server, database and session
CREATE OR REPLACE FUNCTION tsql.db_id(text DEFAULT NULL) RETURNS integer LANGUAGE sql STABLE AS $f$
  SELECT database_id FROM sys.databases WHERE name = coalesce($1, current_database()) $f$;
CREATE OR REPLACE FUNCTION tsql.db_name(integer DEFAULT NULL) RETURNS citext LANGUAGE sql STABLE AS $f$
  SELECT CASE WHEN $1 IS NULL THEN current_database()::citext ELSE (SELECT name FROM sys.databases WHERE database_id = $1) END $f$;
CREATE OR REPLACE FUNCTION tsql.host_name() RETURNS citext LANGUAGE sql STABLE AS $f$
  SELECT coalesce(nullif(current_setting('tsql.host_name', true), ''), (SELECT coalesce(client_hostname, host(client_addr), 'localhost') FROM pg_stat_activity WHERE pid = pg_backend_pid()))::citext $f$;
CREATE OR REPLACE FUNCTION tsql.serverproperty(text) RETURNS text LANGUAGE sql STABLE AS $f$
  SELECT CASE lower($1)
    WHEN 'productversion' THEN '16.0.1000.6' WHEN 'productmajorversion' THEN '16' WHEN 'productminorversion' THEN '0'
    WHEN 'productlevel' THEN 'RTM' WHEN 'edition' THEN 'Developer Edition (64-bit)' WHEN 'engineedition' THEN '3' WHEN 'editionid' THEN '-2117995310'
    WHEN 'machinename' THEN coalesce(nullif(current_setting('tsql.server_name', true), ''), 'localhost')
    WHEN 'computernamephysicalnetbios' THEN coalesce(nullif(current_setting('tsql.server_name', true), ''), 'localhost')
    WHEN 'servername' THEN coalesce(nullif(current_setting('tsql.server_name', true), ''), 'localhost')
    WHEN 'instancename' THEN NULL WHEN 'collation' THEN 'Arabic_CI_AS' WHEN 'isintegratedsecurityonly' THEN '0'
    WHEN 'isclustered' THEN '0' WHEN 'ishadrenabled' THEN '0' WHEN 'isfulltextinstalled' THEN '0' WHEN 'processid' THEN pg_backend_pid()::text
    WHEN '@@version' THEN 'Microsoft SQL Server 2022 (RTM) - 16.0.1000.6 (X64) Developer Edition (64-bit) (stand-in over ' || version() || ')'
    ELSE NULL END $f$;
CREATE OR REPLACE FUNCTION tsql.databasepropertyex(text, text) RETURNS text LANGUAGE sql STABLE AS $f$
  SELECT CASE lower($2) WHEN 'collation' THEN 'Arabic_CI_AS' WHEN 'status' THEN 'ONLINE' WHEN 'recovery' THEN 'SIMPLE'
    WHEN 'updateability' THEN 'READ_WRITE' WHEN 'useraccess' THEN 'MULTI_USER' WHEN 'version' THEN '957' ELSE NULL END
   WHERE tsql.db_id($1) IS NOT NULL $f$;
CREATE OR REPLACE FUNCTION tsql.is_srvrolemember(text, text DEFAULT NULL) RETURNS integer LANGUAGE sql STABLE AS $f$
  SELECT CASE WHEN r.rolsuper THEN 1 WHEN lower($1) = 'dbcreator' AND r.rolcreatedb THEN 1 WHEN lower($1) = 'public' THEN 1 ELSE 0 END
    FROM pg_roles r WHERE r.rolname = coalesce($2, session_user) $f$;
CREATE OR REPLACE FUNCTION tsql.is_member(text) RETURNS integer LANGUAGE sql STABLE AS $f$
  SELECT CASE WHEN r.rolsuper OR lower($1) = 'public' THEN 1 ELSE 0 END FROM pg_roles r WHERE r.rolname = session_user $f$;
CREATE OR REPLACE FUNCTION tsql.has_perms_by_name(text, text, text, text DEFAULT NULL, text DEFAULT NULL) RETURNS integer LANGUAGE sql STABLE AS $f$
  SELECT CASE WHEN r.rolsuper THEN 1 WHEN upper($3) IN ('CREATE ANY DATABASE', 'CREATE DATABASE') THEN r.rolcreatedb::int
              WHEN upper($2) IN ('OBJECT', 'SCHEMA', 'DATABASE') THEN 1 ELSE 0 END
    FROM pg_roles r WHERE r.rolname = session_user $f$;
CREATE OR REPLACE FUNCTION tsql.user_name(integer DEFAULT NULL) RETURNS citext LANGUAGE sql STABLE AS $f$
  SELECT session_user::citext $f$;
CREATE OR REPLACE FUNCTION tsql.user_name(text) RETURNS citext LANGUAGE sql STABLE AS 'SELECT session_user::citext';
CREATE OR REPLACE FUNCTION tsql.user_name(bytea) RETURNS citext LANGUAGE sql STABLE AS 'SELECT session_user::citext';
CREATE OR REPLACE FUNCTION tsql.database_principal_id(text DEFAULT NULL) RETURNS integer LANGUAGE sql STABLE AS $f$
  SELECT CASE WHEN $1 IS NULL OR lower($1) = 'dbo' THEN 1 WHEN lower($1) = 'public' THEN 0
    ELSE coalesce((SELECT principal_id FROM tsql.principals WHERE name = $1), (SELECT oid::int FROM pg_roles WHERE rolname = $1)) END $f$;
CREATE OR REPLACE FUNCTION tsql.is_rolemember(text, text) RETURNS integer LANGUAGE sql STABLE AS $f$
  SELECT CASE WHEN lower($1) = 'public' OR EXISTS (SELECT 1 FROM tsql.role_members WHERE role_name = $1::citext AND member_name = $2::citext) THEN 1
    WHEN tsql.database_principal_id($1) IS NULL OR tsql.database_principal_id($2) IS NULL THEN NULL ELSE 0 END $f$;
CREATE OR REPLACE FUNCTION tsql.drop_security_policy(text) RETURNS void LANGUAGE plpgsql AS $f$
DECLARE p record;
BEGIN
  FOR p IN SELECT polname, polrelid FROM pg_policy WHERE polname = lower($1) LOOP
    EXECUTE format('DROP POLICY %I ON %s', p.polname, p.polrelid::regclass);
    IF NOT EXISTS (SELECT 1 FROM pg_policy WHERE polrelid = p.polrelid) THEN
      EXECUTE format('ALTER TABLE %s DISABLE ROW LEVEL SECURITY', p.polrelid::regclass);
    END IF;
  END LOOP;
END $f$;
CREATE OR REPLACE FUNCTION tsql.suser_id() RETURNS integer LANGUAGE sql STABLE AS $f$
  SELECT CASE WHEN rolsuper THEN 1 ELSE oid::int END FROM pg_roles WHERE rolname = session_user $f$;
CREATE OR REPLACE FUNCTION tsql.session_context(text) RETURNS text LANGUAGE sql STABLE AS $f$
  SELECT value FROM tsql.session_context WHERE pid = pg_backend_pid() AND key = $1 $f$;
CREATE OR REPLACE FUNCTION tsql.string_split(text, text) RETURNS TABLE (value citext) LANGUAGE sql IMMUTABLE AS
  'SELECT x::citext FROM unnest(string_to_array($1, $2)) AS x';

-- catalog views (made anew each time: a view can't change its columns in place)
DO $$
DECLARE v record;
BEGIN
  FOR v IN SELECT schemaname, viewname FROM pg_views WHERE schemaname IN ('sys', 'tsql_information_schema') LOOP
    EXECUTE format('DROP VIEW IF EXISTS %I.%I CASCADE', v.schemaname, v.viewname);
  END LOOP;
END $$;
-- a database's creation time (its first file's); the same on every read, as the program hashes it with database_guid
CREATE OR REPLACE FUNCTION tsql.db_create_date(oid) RETURNS timestamp(3) LANGUAGE plpgsql STABLE AS $f$
BEGIN RETURN (pg_stat_file('base/' || $1 || '/PG_VERSION')).modification::timestamp(3);
EXCEPTION WHEN OTHERS THEN RETURN timestamp '2000-01-01'; END $f$;
CREATE OR REPLACE VIEW sys.databases AS
  SELECT d.datname::citext AS name,
         CASE lower(d.datname) WHEN 'master' THEN 1 WHEN 'tempdb' THEN 2 WHEN 'model' THEN 3 WHEN 'msdb' THEN 4 ELSE d.oid::int END AS database_id,
         NULL::bytea AS owner_sid, tsql.db_create_date(d.oid)::timestamp(3) AS create_date, 160::smallint AS compatibility_level,
         'Arabic_CI_AS'::citext AS collation_name, 0::smallint AS user_access, 'MULTI_USER'::citext AS user_access_desc,
         false AS is_read_only, 0::smallint AS state, 'ONLINE'::citext AS state_desc, 3::smallint AS recovery_model,
         'SIMPLE'::citext AS recovery_model_desc, false AS is_in_standby, NULL::integer AS source_database_id,
         0::smallint AS snapshot_isolation_state, false AS is_read_committed_snapshot_on -- a new database's defaults
    FROM pg_database d WHERE NOT d.datistemplate AND d.datname <> 'postgres';
CREATE OR REPLACE VIEW sys.database_recovery_status AS
  SELECT d.database_id, md5(d.name || (SELECT oid FROM pg_database WHERE datname = d.name::text))::uuid AS database_guid, NULL::uuid AS family_guid
    FROM sys.databases d;
CREATE OR REPLACE VIEW sys.schemas AS
  SELECT CASE n.nspname WHEN 'tsql_information_schema' THEN 'INFORMATION_SCHEMA' ELSE n.nspname END::citext AS name,
         tsql.sid(n.oid) AS schema_id, 1 AS principal_id
    FROM pg_namespace n WHERE n.nspname NOT LIKE 'pg\_%' AND n.nspname NOT IN ('information_schema', 'tsql', 'public');
CREATE OR REPLACE VIEW sys.objects AS
  SELECT coalesce(obj_description(c.oid, 'pg_class'), c.relname)::citext AS name, c.oid::int AS object_id, NULL::integer AS principal_id,
         tsql.sid(c.relnamespace) AS schema_id, 0 AS parent_object_id,
         (CASE WHEN c.relkind IN ('r', 'p') THEN 'U' WHEN c.relkind = 'S' THEN 'SO' ELSE 'V' END)::citext AS type,
         (CASE WHEN c.relkind IN ('r', 'p') THEN 'USER_TABLE' WHEN c.relkind = 'S' THEN 'SEQUENCE_OBJECT' ELSE 'VIEW' END)::citext AS type_desc,
         statement_timestamp()::timestamp(3) AS create_date, statement_timestamp()::timestamp(3) AS modify_date, false AS is_ms_shipped, false AS is_published, false AS is_schema_published
    FROM pg_class c JOIN pg_namespace n ON n.oid = c.relnamespace
   WHERE c.relkind IN ('r', 'p', 'v', 'm') AND n.nspname NOT LIKE 'pg\_%' AND n.nspname NOT IN ('information_schema', 'tsql', 'public', 'sys', 'tsql_information_schema')
  UNION ALL
  SELECT m.name, m.object_id, NULL, tsql.schema_id(m.schema_name), 0, btrim(m.type)::citext,
         (CASE btrim(m.type) WHEN 'P' THEN 'SQL_STORED_PROCEDURE' WHEN 'FN' THEN 'SQL_SCALAR_FUNCTION' WHEN 'IF' THEN 'SQL_INLINE_TABLE_VALUED_FUNCTION'
                      WHEN 'TF' THEN 'SQL_TABLE_VALUED_FUNCTION' WHEN 'TR' THEN 'SQL_TRIGGER' ELSE 'SQL_STORED_PROCEDURE' END)::citext,
         m.create_date, m.modify_date, false, false, false
    FROM tsql.modules m
  UNION ALL
  SELECT k.conname::citext, k.oid::int, NULL, tsql.sid(k.connamespace), k.conrelid::int,
         (CASE k.contype WHEN 'p' THEN 'PK' WHEN 'u' THEN 'UQ' WHEN 'f' THEN 'F' ELSE 'C' END)::citext,
         (CASE k.contype WHEN 'p' THEN 'PRIMARY_KEY_CONSTRAINT' WHEN 'u' THEN 'UNIQUE_CONSTRAINT' WHEN 'f' THEN 'FOREIGN_KEY_CONSTRAINT' ELSE 'CHECK_CONSTRAINT' END)::citext,
         statement_timestamp()::timestamp(3), statement_timestamp()::timestamp(3), false, false, false
    FROM pg_constraint k JOIN pg_namespace n ON n.oid = k.connamespace
   WHERE k.contype IN ('p', 'u', 'f', 'c') AND n.nspname NOT LIKE 'pg\_%' AND n.nspname NOT IN ('information_schema', 'tsql', 'public', 'sys', 'tsql_information_schema');
CREATE OR REPLACE VIEW sys.tables AS
  SELECT o.name, o.object_id, o.principal_id, o.schema_id, o.parent_object_id, o.type, o.type_desc, o.create_date, o.modify_date,
         o.is_ms_shipped, false AS is_replicated, 0::smallint AS temporal_type, false AS is_memory_optimized, 0 AS lob_data_space_id
    FROM sys.objects o WHERE o.type = 'U';
CREATE OR REPLACE VIEW sys.views AS
  SELECT o.name, o.object_id, o.principal_id, o.schema_id, o.parent_object_id, o.type, o.type_desc, o.create_date, o.modify_date, o.is_ms_shipped
    FROM sys.objects o WHERE o.type = 'V';
CREATE OR REPLACE VIEW sys.procedures AS
  SELECT o.name, o.object_id, o.principal_id, o.schema_id, o.parent_object_id, o.type, o.type_desc, o.create_date, o.modify_date, o.is_ms_shipped
    FROM sys.objects o WHERE o.type IN ('P', 'PC');
CREATE OR REPLACE VIEW sys.sql_modules AS
  SELECT m.object_id, m.definition::citext AS definition, true AS uses_ansi_nulls, true AS uses_quoted_identifier FROM tsql.modules m
  UNION ALL
  SELECT c.oid::int, coalesce((SELECT t.definition FROM tsql.view_text t WHERE t.oid = c.oid), 'CREATE VIEW ' || c.relname || ' AS ' || pg_get_viewdef(c.oid))::citext, true, true FROM pg_class c WHERE c.relkind = 'v'
     AND c.relnamespace NOT IN (SELECT oid FROM pg_namespace WHERE nspname IN ('pg_catalog', 'information_schema', 'sys', 'tsql', 'tsql_information_schema'));
CREATE OR REPLACE VIEW sys.types AS
  SELECT v.name::citext AS name, v.id::smallint AS system_type_id, v.id AS user_type_id, 4 AS schema_id, NULL::integer AS principal_id,
         v.len::smallint AS max_length, v.prec::smallint AS precision, v.scale::smallint AS scale, 'Arabic_CI_AS'::citext AS collation_name,
         true AS is_nullable, false AS is_user_defined, false AS is_assembly_type, false AS is_table_type
    FROM (VALUES ('image', 34, 16, 0, 0), ('text', 35, 16, 0, 0), ('uniqueidentifier', 36, 16, 0, 0), ('date', 40, 3, 10, 0),
                 ('time', 41, 5, 16, 7), ('datetime2', 42, 8, 27, 7), ('datetimeoffset', 43, 10, 34, 7), ('tinyint', 48, 1, 3, 0),
                 ('smallint', 52, 2, 5, 0), ('int', 56, 4, 10, 0), ('smalldatetime', 58, 4, 16, 0), ('real', 59, 4, 24, 0),
                 ('money', 60, 8, 19, 4), ('datetime', 61, 8, 23, 3), ('float', 62, 8, 53, 0), ('sql_variant', 98, 8016, 0, 0),
                 ('ntext', 99, 16, 0, 0), ('bit', 104, 1, 1, 0), ('decimal', 106, 17, 38, 38), ('numeric', 108, 17, 38, 38),
                 ('smallmoney', 122, 4, 10, 4), ('bigint', 127, 8, 19, 0), ('varbinary', 165, 8000, 0, 0), ('varchar', 167, 8000, 0, 0),
                 ('binary', 173, 8000, 0, 0), ('char', 175, 8000, 0, 0), ('timestamp', 189, 8, 0, 0), ('nvarchar', 231, 8000, 0, 0),
                 ('nchar', 239, 8000, 0, 0), ('xml', 241, -1, 0, 0), ('sysname', 256, 256, 0, 0)) AS v(name, id, len, prec, scale);
CREATE OR REPLACE VIEW sys.columns AS
  SELECT a.attrelid::int AS object_id, coalesce(nullif(split_part(col_description(a.attrelid, a.attnum), E'\t', 1), ''), a.attname)::citext AS name,
         a.attnum::int AS column_id,
         coalesce(t.system_type_id, 98::smallint) AS system_type_id, coalesce(t.user_type_id, 98) AS user_type_id,
         tsql.type_length(ct.ty) AS max_length,
         (CASE WHEN tsql.type_base(ct.ty) IN ('decimal', 'numeric') THEN coalesce(tsql.type_arg(ct.ty, 1), '18')::int ELSE coalesce(t.precision, 0) END)::smallint AS precision,
         (CASE WHEN tsql.type_base(ct.ty) IN ('decimal', 'numeric') THEN coalesce(tsql.type_arg(ct.ty, 2), '0')::int ELSE coalesce(t.scale, 0) END)::smallint AS scale,
         CASE WHEN t.name IN ('char', 'varchar', 'nchar', 'nvarchar', 'text', 'ntext', 'sysname') THEN 'Arabic_CI_AS'::citext END AS collation_name,
         NOT a.attnotnull AS is_nullable, a.attidentity <> '' AS is_identity, a.attgenerated <> '' AS is_computed,
         false AS is_rowguidcol, false AS is_sparse, false AS is_hidden, false AS is_ansi_padded,
         CASE WHEN a.atthasdef THEN (SELECT d.oid::int FROM pg_attrdef d WHERE d.adrelid = a.attrelid AND d.adnum = a.attnum) ELSE 0 END AS default_object_id,
         0 AS rule_object_id, 0::smallint AS generated_always_type
    FROM pg_attribute a
    JOIN pg_class c ON c.oid = a.attrelid AND c.relkind IN ('r', 'p', 'v', 'm')
    CROSS JOIN LATERAL (SELECT tsql.column_type(a.attrelid, a.attnum) AS ty OFFSET 0) ct -- OFFSET 0: worked out once a column, not once a type it is matched with
    LEFT JOIN sys.types t ON t.name = (CASE tsql.type_base(ct.ty) WHEN 'rowversion' THEN 'timestamp' ELSE tsql.type_base(ct.ty) END)
   WHERE a.attnum > 0 AND NOT a.attisdropped;
CREATE OR REPLACE VIEW sys.all_columns AS SELECT * FROM sys.columns;
CREATE OR REPLACE VIEW sys.identity_columns AS
  SELECT c.*, 1::numeric AS seed_value, 1::numeric AS increment_value,
         (SELECT s.last_value FROM pg_sequences s WHERE format('%I.%I', s.schemaname, s.sequencename) = pg_get_serial_sequence(c.object_id::oid::regclass::text, a.attname)
             OR s.sequencename = pg_get_serial_sequence(c.object_id::oid::regclass::text, a.attname))::numeric AS last_value
    FROM sys.columns c JOIN pg_attribute a ON a.attrelid = c.object_id::oid AND a.attnum = c.column_id WHERE c.is_identity;
CREATE OR REPLACE VIEW sys.computed_columns AS SELECT c.*, nullif(split_part(col_description(c.object_id::oid, c.column_id), E'\t', 3), '')::citext AS definition, true AS is_persisted FROM sys.columns c WHERE c.is_computed;
CREATE OR REPLACE VIEW sys.indexes AS
  SELECT i.indrelid::int AS object_id,
         coalesce(obj_description(x.oid, 'pg_class'), CASE WHEN strpos(x.relname, '$') > 0 THEN substr(x.relname, strpos(x.relname, '$') + 1) ELSE x.relname END)::citext AS name,
         x.oid AS pg_index_oid,
         (CASE WHEN i.indisprimary THEN 1 ELSE 1 + row_number() OVER (PARTITION BY i.indrelid ORDER BY i.indexrelid) END)::int AS index_id,
         (CASE WHEN i.indisprimary THEN 1 ELSE 2 END)::smallint AS type, (CASE WHEN i.indisprimary THEN 'CLUSTERED' ELSE 'NONCLUSTERED' END)::citext AS type_desc,
         i.indisunique AS is_unique, i.indisprimary AS is_primary_key,
         EXISTS (SELECT 1 FROM pg_constraint k WHERE k.conindid = i.indexrelid AND k.contype = 'u') AS is_unique_constraint,
         i.indpred IS NOT NULL AS has_filter, pg_get_expr(i.indpred, i.indrelid)::citext AS filter_definition,
         false AS is_disabled, false AS is_hypothetical, false AS ignore_dup_key, 0::smallint AS fill_factor, true AS allow_row_locks, true AS allow_page_locks, 1 AS data_space_id
    FROM pg_index i JOIN pg_class x ON x.oid = i.indexrelid JOIN pg_namespace n ON n.oid = x.relnamespace
   WHERE n.nspname NOT LIKE 'pg\_%' AND n.nspname NOT IN ('information_schema', 'tsql', 'public', 'sys', 'tsql_information_schema');
CREATE OR REPLACE VIEW sys.index_columns AS
  SELECT ix.object_id, ix.index_id, k.n::int AS index_column_id, i.indkey[k.n - 1]::int AS column_id,
         (CASE WHEN k.n <= i.indnkeyatts THEN k.n ELSE 0 END)::smallint AS key_ordinal, 0::smallint AS partition_ordinal,
         (i.indoption[k.n - 1] & 1) = 1 AS is_descending_key, k.n > i.indnkeyatts AS is_included_column
    FROM sys.indexes ix
    JOIN pg_index i ON i.indexrelid = ix.pg_index_oid
    CROSS JOIN LATERAL generate_series(1, i.indnatts) AS k(n);
CREATE OR REPLACE VIEW sys.key_constraints AS
  SELECT o.*, CASE WHEN o.type = 'PK' THEN 1 ELSE 2 END AS unique_index_id, false AS is_system_named
    FROM sys.objects o WHERE o.type IN ('PK', 'UQ');
CREATE OR REPLACE VIEW sys.foreign_keys AS
  SELECT o.*, k.confrelid::int AS referenced_object_id, 1 AS key_index_id, false AS is_disabled, false AS is_not_trusted, false AS is_not_for_replication,
         (CASE k.confdeltype WHEN 'c' THEN 1 WHEN 'n' THEN 2 WHEN 'd' THEN 3 ELSE 0 END)::smallint AS delete_referential_action,
         (CASE k.confdeltype WHEN 'c' THEN 'CASCADE' WHEN 'n' THEN 'SET_NULL' WHEN 'd' THEN 'SET_DEFAULT' ELSE 'NO_ACTION' END)::citext AS delete_referential_action_desc,
         (CASE k.confupdtype WHEN 'c' THEN 1 WHEN 'n' THEN 2 WHEN 'd' THEN 3 ELSE 0 END)::smallint AS update_referential_action,
         (CASE k.confupdtype WHEN 'c' THEN 'CASCADE' WHEN 'n' THEN 'SET_NULL' WHEN 'd' THEN 'SET_DEFAULT' ELSE 'NO_ACTION' END)::citext AS update_referential_action_desc
    FROM sys.objects o JOIN pg_constraint k ON k.oid = o.object_id::oid WHERE o.type = 'F';
CREATE OR REPLACE VIEW sys.foreign_key_columns AS
  SELECT k.oid::int AS constraint_object_id, x.n::int AS constraint_column_id, k.conrelid::int AS parent_object_id, k.conkey[x.n]::int AS parent_column_id,
         k.confrelid::int AS referenced_object_id, k.confkey[x.n]::int AS referenced_column_id
    FROM pg_constraint k CROSS JOIN LATERAL generate_series(1, array_length(k.conkey, 1)) AS x(n) WHERE k.contype = 'f';
CREATE OR REPLACE VIEW sys.check_constraints AS
  SELECT o.*, false AS is_disabled, false AS is_not_trusted, NULL::integer AS parent_column_id, pg_get_constraintdef(k.oid)::citext AS definition
    FROM sys.objects o JOIN pg_constraint k ON k.oid = o.object_id::oid WHERE o.type = 'C';
CREATE OR REPLACE VIEW sys.default_constraints AS
  SELECT coalesce(nullif(split_part(col_description(c.oid, a.attnum), E'\t', 3), ''), 'DF_' || c.relname || '_' || a.attname)::citext AS name, d.oid::int AS object_id, tsql.sid(c.relnamespace) AS schema_id,
         c.oid::int AS parent_object_id, 'D'::citext AS type, 'DEFAULT_CONSTRAINT'::citext AS type_desc, a.attnum::int AS parent_column_id,
         ('(' || replace(pg_get_expr(d.adbin, d.adrelid), 'gen_random_uuid()', 'newid()') || ')')::citext AS definition, false AS is_system_named
    FROM pg_attrdef d JOIN pg_class c ON c.oid = d.adrelid JOIN pg_attribute a ON a.attrelid = d.adrelid AND a.attnum = d.adnum;
CREATE OR REPLACE VIEW sys.triggers AS
  SELECT t.tgname::citext AS name, t.oid::int AS object_id, 1::smallint AS parent_class, t.tgrelid::int AS parent_id, 'TR'::citext AS type,
         'SQL_TRIGGER'::citext AS type_desc, t.tgenabled = 'D' AS is_disabled, false AS is_instead_of_trigger, false AS is_ms_shipped
    FROM pg_trigger t WHERE NOT t.tgisinternal;
CREATE OR REPLACE VIEW sys.extended_properties AS
  SELECT e.class::smallint AS class, (CASE e.class WHEN 0 THEN 'DATABASE' WHEN 1 THEN 'OBJECT_OR_COLUMN' ELSE 'SCHEMA' END)::citext AS class_desc,
         e.major_id, e.minor_id, e.name, e.value AS value FROM tsql.extended_properties e;
CREATE OR REPLACE VIEW sys.sequences AS
  SELECT o.*, s.start_value::numeric AS start_value, s.increment_by::numeric AS increment, s.last_value::numeric AS current_value
    FROM sys.objects o JOIN pg_class c ON c.oid = o.object_id::oid JOIN pg_sequences s ON s.sequencename = c.relname WHERE o.type = 'SO';
CREATE OR REPLACE VIEW sys.parameters AS
  SELECT NULL::integer AS object_id, NULL::citext AS name, NULL::integer AS parameter_id, NULL::smallint AS system_type_id, NULL::integer AS user_type_id,
         NULL::smallint AS max_length, false AS is_output WHERE false;
CREATE OR REPLACE VIEW sys.synonyms AS SELECT o.*, NULL::citext AS base_object_name FROM sys.objects o WHERE false;
CREATE OR REPLACE VIEW sys.table_types AS SELECT NULL::citext AS name, NULL::integer AS user_type_id, NULL::integer AS type_table_object_id, NULL::integer AS schema_id WHERE false;
CREATE OR REPLACE VIEW sys.sql_expression_dependencies AS
  SELECT NULL::integer AS referencing_id, NULL::integer AS referenced_id, NULL::citext AS referenced_entity_name, NULL::citext AS referenced_schema_name,
         NULL::integer AS referencing_minor_id, NULL::integer AS referenced_minor_id, false AS is_schema_bound_reference WHERE false;
CREATE OR REPLACE FUNCTION sys.dm_sql_referenced_entities(text, text) RETURNS TABLE (referenced_id integer, referenced_minor_id integer, referenced_entity_name citext, referenced_minor_name citext)
  LANGUAGE sql STABLE AS $f$ SELECT NULL::integer, NULL::integer, NULL::citext, NULL::citext WHERE false $f$;
CREATE OR REPLACE VIEW sys.partitions AS
  SELECT c.oid::bigint AS partition_id, c.oid::int AS object_id, 1 AS index_id, 1 AS partition_number, greatest(c.reltuples, 0)::bigint AS rows
    FROM pg_class c WHERE c.relkind IN ('r', 'p');
CREATE OR REPLACE VIEW sys.database_files AS
  SELECT 1 AS file_id, 0::smallint AS type, 'ROWS'::citext AS type_desc, current_database()::citext AS name,
         current_setting('data_directory')::citext AS physical_name, (pg_database_size(current_database()) / 8192)::int AS size, 0::smallint AS state, 'ONLINE'::citext AS state_desc
  UNION ALL
  SELECT 2, 1::smallint, 'LOG'::citext, (current_database() || '_log')::citext, current_setting('data_directory')::citext, 128, 0::smallint, 'ONLINE'::citext;
-- IDENTITY_CACHE is off: PostgreSQL's identity sequences (cache 1) leave no gaps behind a restart
CREATE OR REPLACE VIEW sys.database_scoped_configurations AS
  SELECT 6 AS configuration_id, 'IDENTITY_CACHE'::citext AS name, 0::bigint AS value, NULL::bigint AS value_for_secondary, false AS is_value_default;
CREATE OR REPLACE VIEW sys.master_files AS
  SELECT d.database_id, f.file_id, f.type, f.type_desc, (d.name || CASE WHEN f.type = 1 THEN '_log' ELSE '' END)::citext AS name, f.physical_name, f.size, f.state, f.state_desc
    FROM sys.databases d CROSS JOIN (SELECT file_id, type, type_desc, physical_name, size, state, state_desc FROM sys.database_files) f;
CREATE OR REPLACE VIEW sys.server_principals AS
  SELECT r.rolname::citext AS name, r.oid::int AS principal_id, NULL::bytea AS sid, (CASE WHEN r.rolcanlogin THEN 'S' ELSE 'R' END)::citext AS type,
         (CASE WHEN r.rolcanlogin THEN 'SQL_LOGIN' ELSE 'SERVER_ROLE' END)::citext AS type_desc, NOT r.rolcanlogin AS is_disabled,
         'master'::citext AS default_database_name, statement_timestamp()::timestamp(3) AS create_date, statement_timestamp()::timestamp(3) AS modify_date
    FROM pg_roles r WHERE r.rolname NOT LIKE 'pg\_%';
CREATE OR REPLACE VIEW sys.sql_logins AS SELECT p.*, false AS is_policy_checked, false AS is_expiration_checked FROM sys.server_principals p WHERE p.type = 'S';
CREATE OR REPLACE VIEW sys.database_principals AS
  SELECT (CASE WHEN r.rolsuper THEN 'dbo' ELSE r.rolname END)::citext AS name, (CASE WHEN r.rolsuper THEN 1 ELSE r.oid::int END) AS principal_id,
         'S'::citext AS type, 'SQL_USER'::citext AS type_desc, 'dbo'::citext AS default_schema_name, NULL::bytea AS sid, false AS is_fixed_role
    FROM pg_roles r WHERE r.rolcanlogin AND r.rolname NOT LIKE 'pg\_%'
  UNION ALL
  SELECT p.name, p.principal_id, p.type::citext, (CASE p.type WHEN 'R' THEN 'DATABASE_ROLE' ELSE 'SQL_USER' END)::citext, 'dbo'::citext, NULL::bytea, false
    FROM tsql.principals p;
CREATE OR REPLACE VIEW sys.database_role_members AS
  SELECT tsql.database_principal_id(m.role_name) AS role_principal_id, tsql.database_principal_id(m.member_name) AS member_principal_id FROM tsql.role_members m;
CREATE OR REPLACE VIEW sys.database_permissions AS
  SELECT p.class, (CASE p.class WHEN 0 THEN 'DATABASE' WHEN 3 THEN 'SCHEMA' ELSE 'OBJECT_OR_COLUMN' END)::citext AS class_desc, p.major_id, 0 AS minor_id,
         tsql.database_principal_id(p.grantee) AS grantee_principal_id, 1 AS grantor_principal_id, p.permission_name, p.state::citext AS state,
         (CASE p.state WHEN 'G' THEN 'GRANT' WHEN 'W' THEN 'GRANT_WITH_GRANT_OPTION' ELSE 'DENY' END)::citext AS state_desc
    FROM tsql.permissions p;
CREATE OR REPLACE VIEW sys.security_policies AS
  SELECT p.polname::citext AS name, min(p.oid)::int AS object_id, min(tsql.sid(c.relnamespace)) AS schema_id, bool_or(c.relrowsecurity) AS is_enabled
    FROM pg_policy p JOIN pg_class c ON c.oid = p.polrelid GROUP BY p.polname;
CREATE OR REPLACE VIEW sys.security_predicates AS
  SELECT s.object_id, p.polrelid::int AS target_object_id, 0::smallint AS predicate_type, 'FILTER'::citext AS predicate_type_desc,
         pg_get_expr(p.polqual, p.polrelid)::citext AS predicate_definition
    FROM pg_policy p JOIN sys.security_policies s ON s.name = p.polname::citext;
CREATE OR REPLACE VIEW sys.trigger_events AS SELECT NULL::integer AS object_id, NULL::integer AS type, NULL::citext AS type_desc WHERE false;
CREATE OR REPLACE VIEW sys.fulltext_languages AS SELECT NULL::integer AS lcid, NULL::citext AS name WHERE false;
CREATE OR REPLACE VIEW sys.fulltext_indexes AS SELECT NULL::integer AS object_id, NULL::integer AS unique_index_id, NULL::integer AS fulltext_catalog_id, false AS is_enabled WHERE false;
CREATE OR REPLACE VIEW sys.fulltext_index_columns AS SELECT NULL::integer AS object_id, NULL::integer AS column_id WHERE false;
CREATE OR REPLACE VIEW sys.fulltext_catalogs AS SELECT NULL::integer AS fulltext_catalog_id, NULL::citext AS name WHERE false;
CREATE OR REPLACE VIEW sys.dm_db_index_usage_stats AS
  SELECT NULL::integer AS database_id, NULL::integer AS object_id, NULL::integer AS index_id, 0::bigint AS user_seeks, 0::bigint AS user_scans,
         0::bigint AS user_lookups, 0::bigint AS user_updates, NULL::timestamp(3) AS last_user_seek, NULL::timestamp(3) AS last_user_scan WHERE false;
CREATE OR REPLACE VIEW sys.dm_exec_sessions AS
  SELECT a.pid::smallint AS session_id, a.backend_start::timestamp(3) AS login_time, coalesce(a.client_hostname, host(a.client_addr), 'localhost')::citext AS host_name,
         a.application_name::citext AS program_name, a.usename::citext AS login_name, (CASE a.state WHEN 'active' THEN 'running' ELSE 'sleeping' END)::citext AS status,
         (SELECT database_id FROM sys.databases WHERE name = a.datname::citext) AS database_id, true AS is_user_process, coalesce(a.query_start, a.backend_start)::timestamp(3) AS last_request_start_time,
         coalesce(a.state_change, a.backend_start)::timestamp(3) AS last_request_end_time, 0 AS host_process_id
    FROM pg_stat_activity a WHERE a.backend_type = 'client backend';
CREATE OR REPLACE VIEW sys.dm_exec_connections AS
  SELECT a.pid::smallint AS session_id, a.backend_start::timestamp(3) AS connect_time, 'TCP'::citext AS net_transport, 'TSQL'::citext AS protocol_type,
         coalesce(host(a.client_addr), '127.0.0.1')::citext AS client_net_address, '127.0.0.1'::citext AS local_net_address, 1433 AS local_tcp_port, 'SQL'::citext AS auth_scheme
    FROM pg_stat_activity a WHERE a.backend_type = 'client backend';
CREATE OR REPLACE VIEW sys.dm_server_services AS
  SELECT 'SQL Server (MSSQLSERVER)'::citext AS servicename, 'Automatic'::citext AS startup_type_desc, 'Running'::citext AS status_desc, NULL::citext AS service_account, NULL::citext AS filename;
CREATE OR REPLACE VIEW sys.dm_server_registry AS SELECT NULL::citext AS registry_key, NULL::citext AS value_name, NULL::text AS value_data WHERE false;
CREATE OR REPLACE FUNCTION sys.fn_my_permissions(text, text) RETURNS TABLE (entity_name citext, subentity_name citext, permission_name citext) LANGUAGE sql STABLE AS $f$
  SELECT NULL::citext, ''::citext, p::citext FROM pg_roles r,
    unnest(CASE WHEN r.rolsuper THEN ARRAY['CONNECT SQL', 'CONTROL SERVER', 'CREATE ANY DATABASE', 'ALTER ANY DATABASE', 'VIEW ANY DATABASE', 'VIEW SERVER STATE', 'ALTER ANY LOGIN', 'SHUTDOWN']
                WHEN r.rolcreatedb THEN ARRAY['CONNECT SQL', 'CREATE ANY DATABASE', 'VIEW ANY DATABASE'] ELSE ARRAY['CONNECT SQL', 'VIEW ANY DATABASE'] END) AS p
   WHERE r.rolname = session_user AND upper(coalesce($2, 'SERVER')) = 'SERVER'
  UNION ALL
  SELECT NULL::citext, ''::citext, p::citext FROM unnest(ARRAY['SELECT', 'INSERT', 'UPDATE', 'DELETE', 'EXECUTE', 'ALTER', 'CREATE TABLE', 'CONNECT']) AS p
   WHERE upper(coalesce($2, 'SERVER')) <> 'SERVER' $f$;
CREATE OR REPLACE VIEW sys.sysobjects AS
  SELECT o.name, o.object_id AS id, btrim(o.type)::citext AS xtype, btrim(o.type)::citext AS type, o.schema_id AS uid, o.parent_object_id AS parent_obj, o.create_date AS crdate
    FROM sys.objects o;
CREATE OR REPLACE VIEW sys.syscolumns AS
  SELECT c.name, c.object_id AS id, c.system_type_id::smallint AS xtype, c.max_length AS length, c.column_id::smallint AS colid, c.is_nullable::int AS isnullable
    FROM sys.columns c;
CREATE OR REPLACE VIEW sys.sysdatabases AS SELECT d.name, d.database_id::smallint AS dbid, NULL::citext AS filename, d.create_date AS crdate FROM sys.databases d;

-- INFORMATION_SCHEMA
-- NUMERIC_PRECISION is tinyint, as SQL Server answers it (a reader's GetByte takes it): PostgreSQL's one-byte ""char"", answered as tinyint.
CREATE OR REPLACE VIEW tsql_information_schema.tables AS
  SELECT current_database()::citext AS table_catalog, tsql.schema_name(o.schema_id) AS table_schema, o.name AS table_name,
         (CASE WHEN o.type = 'U' THEN 'BASE TABLE' ELSE 'VIEW' END)::citext AS table_type
    FROM sys.objects o WHERE o.type IN ('U', 'V');
CREATE OR REPLACE VIEW tsql_information_schema.columns AS
  SELECT current_database()::citext AS table_catalog, tsql.schema_name(o.schema_id) AS table_schema, o.name AS table_name, c.name AS column_name,
         c.column_id AS ordinal_position, pg_get_expr(d.adbin, d.adrelid)::citext AS column_default,
         (CASE WHEN c.is_nullable THEN 'YES' ELSE 'NO' END)::citext AS is_nullable, tsql.type_base(ct.ty)::citext AS data_type,
         CASE WHEN tsql.type_base(ct.ty) IN ('nvarchar', 'nchar') THEN CASE WHEN c.max_length = -1 THEN -1 ELSE c.max_length / 2 END
              WHEN tsql.type_base(ct.ty) IN ('varchar', 'char', 'varbinary', 'binary') THEN c.max_length::int END AS character_maximum_length,
         CASE WHEN tsql.type_base(ct.ty) IN ('nvarchar', 'nchar', 'varchar', 'char', 'varbinary', 'binary') THEN c.max_length::int END AS character_octet_length,
         CASE WHEN tsql.type_base(ct.ty) IN ('decimal', 'numeric', 'int', 'bigint', 'smallint', 'tinyint', 'money', 'smallmoney', 'float', 'real') THEN c.precision::int::""char"" END AS numeric_precision,
         CASE WHEN tsql.type_base(ct.ty) IN ('decimal', 'numeric', 'int', 'bigint', 'smallint', 'tinyint', 'money', 'smallmoney') THEN c.scale::int END AS numeric_scale,
         CASE WHEN tsql.type_base(ct.ty) IN ('datetime', 'datetime2', 'smalldatetime', 'date', 'time', 'datetimeoffset') THEN c.scale::smallint END AS datetime_precision,
         c.collation_name
    FROM sys.columns c JOIN sys.objects o ON o.object_id = c.object_id AND o.type IN ('U', 'V')
    CROSS JOIN LATERAL (SELECT tsql.column_type(c.object_id::oid, c.column_id::smallint) AS ty) ct
    LEFT JOIN pg_attrdef d ON d.adrelid = c.object_id::oid AND d.adnum = c.column_id;
CREATE OR REPLACE VIEW tsql_information_schema.views AS
  SELECT table_catalog, table_schema, table_name, NULL::citext AS view_definition, 'NONE'::citext AS check_option, 'NO'::citext AS is_updatable
    FROM tsql_information_schema.tables WHERE table_type = 'VIEW';
CREATE OR REPLACE VIEW tsql_information_schema.routines AS
  SELECT current_database()::citext AS specific_catalog, m.schema_name AS specific_schema, m.name AS specific_name,
         current_database()::citext AS routine_catalog, m.schema_name AS routine_schema, m.name AS routine_name,
         (CASE WHEN btrim(m.type) IN ('P', 'PC') THEN 'PROCEDURE' ELSE 'FUNCTION' END)::citext AS routine_type, m.definition::citext AS routine_definition,
         m.create_date AS created, m.modify_date AS last_altered
    FROM tsql.modules m;
CREATE OR REPLACE VIEW tsql_information_schema.schemata AS
  SELECT current_database()::citext AS catalog_name, s.name AS schema_name, 'dbo'::citext AS schema_owner FROM sys.schemas s;
CREATE OR REPLACE VIEW tsql_information_schema.table_constraints AS
  SELECT current_database()::citext AS constraint_catalog, tsql.schema_name(o.schema_id) AS constraint_schema, o.name AS constraint_name,
         current_database()::citext AS table_catalog, tsql.schema_name(o.schema_id) AS table_schema, tsql.object_name(o.parent_object_id) AS table_name,
         (CASE btrim(o.type) WHEN 'PK' THEN 'PRIMARY KEY' WHEN 'UQ' THEN 'UNIQUE' WHEN 'F' THEN 'FOREIGN KEY' ELSE 'CHECK' END)::citext AS constraint_type
    FROM sys.objects o WHERE btrim(o.type) IN ('PK', 'UQ', 'F', 'C');
CREATE OR REPLACE VIEW tsql_information_schema.key_column_usage AS
  SELECT current_database()::citext AS constraint_catalog, tsql.schema_name(tsql.sid(k.connamespace)) AS constraint_schema, k.conname::citext AS constraint_name,
         current_database()::citext AS table_catalog, tsql.schema_name(tsql.sid(k.connamespace)) AS table_schema, tsql.object_name(k.conrelid::int) AS table_name,
         tsql.col_name(k.conrelid::int, k.conkey[x.n]) AS column_name, x.n::int AS ordinal_position
    FROM pg_constraint k CROSS JOIN LATERAL generate_series(1, array_length(k.conkey, 1)) AS x(n) WHERE k.contype IN ('p', 'u', 'f');
RESET check_function_bodies;
RESET client_min_messages;
";
    }
}
