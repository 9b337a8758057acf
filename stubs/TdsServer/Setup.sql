-- SQL Server stand-in for this machine: the T-SQL functions, operators and catalog views that the
-- stand-in creates in each PostgreSQL database it opens (run once per database and process).
CREATE EXTENSION IF NOT EXISTS citext;
CREATE SCHEMA IF NOT EXISTS sys;
CREATE TABLE IF NOT EXISTS sys.tds_procs (name text PRIMARY KEY, params text, body text);

-- string + string
CREATE OR REPLACE FUNCTION tsql_concat(a text, b text) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT a || b';
DO $$ BEGIN
  IF NOT EXISTS (SELECT 1 FROM pg_operator WHERE oprname = '+' AND oprleft = 'text'::regtype AND oprright = 'text'::regtype) THEN
    CREATE OPERATOR + (LEFTARG = text, RIGHTARG = text, FUNCTION = tsql_concat);
  END IF;
END $$;

-- datetime: SQL Server keeps 1/300 s; GETDATE() lands on that grid so values read back compare equal
CREATE OR REPLACE FUNCTION getdate() RETURNS timestamp LANGUAGE sql VOLATILE AS $$
  SELECT date_trunc('second', t) + (round(round((extract(microseconds FROM t)::numeric % 1000000) * 0.0003) * 10 / 3.0) / 1000) * interval '1 second'
  FROM (SELECT localtimestamp AS t) x $$;

CREATE OR REPLACE FUNCTION len(s text) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT length(rtrim(s))';
CREATE OR REPLACE FUNCTION charindex(f text, s text) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT strpos(lower(s), lower(f))';
CREATE OR REPLACE FUNCTION charindex(f text, s text, st integer) RETURNS integer LANGUAGE sql IMMUTABLE AS
  'SELECT CASE WHEN strpos(lower(substr(s, greatest(st, 1))), lower(f)) = 0 THEN 0 ELSE strpos(lower(substr(s, greatest(st, 1))), lower(f)) + greatest(st, 1) - 1 END';
CREATE OR REPLACE FUNCTION year(d timestamp) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT extract(year FROM d)::int';
CREATE OR REPLACE FUNCTION month(d timestamp) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT extract(month FROM d)::int';
CREATE OR REPLACE FUNCTION day(d timestamp) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT extract(day FROM d)::int';
CREATE OR REPLACE FUNCTION isnumeric(s text) RETURNS integer LANGUAGE sql IMMUTABLE AS
  $$SELECT CASE WHEN s ~ '^\s*[-+]?(\d+\.?\d*|\.\d+)([eE][-+]?\d+)?\s*$' THEN 1 ELSE 0 END$$;
CREATE OR REPLACE FUNCTION object_id(n text) RETURNS integer LANGUAGE sql STABLE AS
  $$SELECT to_regclass(lower(replace(replace(regexp_replace(n, '^(\[?dbo\]?\.)', '', 'i'), '[', ''), ']', '')))::oid::int$$;
CREATE OR REPLACE FUNCTION space(n integer) RETURNS text LANGUAGE sql IMMUTABLE AS $$SELECT repeat(' ', n)$$;
CREATE OR REPLACE FUNCTION replicate(s text, n integer) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT repeat(s, n)';
CREATE OR REPLACE FUNCTION round(v double precision, n integer) RETURNS double precision LANGUAGE sql IMMUTABLE AS 'SELECT round(v::numeric, n)::double precision';
CREATE OR REPLACE FUNCTION newid() RETURNS uuid LANGUAGE sql VOLATILE AS 'SELECT gen_random_uuid()';

-- DATEADD / DATEDIFF / DATEPART with datepart words
CREATE OR REPLACE FUNCTION tsql_unit(p text) RETURNS text LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE lower(p)
    WHEN 'year' THEN 'year' WHEN 'yy' THEN 'year' WHEN 'yyyy' THEN 'year'
    WHEN 'quarter' THEN 'quarter' WHEN 'qq' THEN 'quarter' WHEN 'q' THEN 'quarter'
    WHEN 'month' THEN 'month' WHEN 'mm' THEN 'month' WHEN 'm' THEN 'month'
    WHEN 'dayofyear' THEN 'doy' WHEN 'dy' THEN 'doy' WHEN 'y' THEN 'doy'
    WHEN 'day' THEN 'day' WHEN 'dd' THEN 'day' WHEN 'd' THEN 'day'
    WHEN 'week' THEN 'week' WHEN 'wk' THEN 'week' WHEN 'ww' THEN 'week'
    WHEN 'weekday' THEN 'dow' WHEN 'dw' THEN 'dow' WHEN 'w' THEN 'dow'
    WHEN 'hour' THEN 'hour' WHEN 'hh' THEN 'hour'
    WHEN 'minute' THEN 'minute' WHEN 'mi' THEN 'minute' WHEN 'n' THEN 'minute'
    WHEN 'second' THEN 'second' WHEN 'ss' THEN 'second' WHEN 's' THEN 'second'
    WHEN 'millisecond' THEN 'millisecond' WHEN 'ms' THEN 'millisecond'
    ELSE lower(p) END $$;

CREATE OR REPLACE FUNCTION tsql_dateadd(p text, n numeric, d timestamp) RETURNS timestamp LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE tsql_unit(p)
    WHEN 'year' THEN d + make_interval(years => trunc(n)::int)
    WHEN 'quarter' THEN d + make_interval(months => 3 * trunc(n)::int)
    WHEN 'month' THEN d + make_interval(months => trunc(n)::int)
    WHEN 'week' THEN d + make_interval(days => 7 * trunc(n)::int)
    WHEN 'hour' THEN d + trunc(n) * interval '1 hour'
    WHEN 'minute' THEN d + trunc(n) * interval '1 minute'
    WHEN 'second' THEN d + trunc(n) * interval '1 second'
    WHEN 'millisecond' THEN d + trunc(n) * interval '1 millisecond'
    ELSE d + trunc(n) * interval '1 day' END $$;
CREATE OR REPLACE FUNCTION tsql_dateadd(p text, n numeric, d integer) RETURNS timestamp LANGUAGE sql IMMUTABLE AS
  $$SELECT tsql_dateadd(p, n, timestamp '1900-01-01' + d * interval '1 day')$$;

CREATE OR REPLACE FUNCTION tsql_datediff(p text, a timestamp, b timestamp) RETURNS integer LANGUAGE sql IMMUTABLE AS $$
  SELECT (CASE tsql_unit(p)
    WHEN 'year' THEN extract(year FROM b) - extract(year FROM a)
    WHEN 'quarter' THEN (extract(year FROM b) - extract(year FROM a)) * 4 + extract(quarter FROM b) - extract(quarter FROM a)
    WHEN 'month' THEN (extract(year FROM b) - extract(year FROM a)) * 12 + extract(month FROM b) - extract(month FROM a)
    WHEN 'week' THEN ((b::date - extract(dow FROM b)::int) - (a::date - extract(dow FROM a)::int)) / 7
    WHEN 'hour' THEN extract(epoch FROM date_trunc('hour', b) - date_trunc('hour', a)) / 3600
    WHEN 'minute' THEN extract(epoch FROM date_trunc('minute', b) - date_trunc('minute', a)) / 60
    WHEN 'second' THEN extract(epoch FROM date_trunc('second', b) - date_trunc('second', a))
    WHEN 'millisecond' THEN extract(epoch FROM b - a) * 1000
    ELSE b::date - a::date END)::int $$;

CREATE OR REPLACE FUNCTION tsql_datepart(p text, d timestamp) RETURNS integer LANGUAGE plpgsql IMMUTABLE AS $$
BEGIN
  IF tsql_unit(p) = 'dow' THEN RETURN extract(dow FROM d)::int + 1; END IF;
  IF tsql_unit(p) = 'millisecond' THEN RETURN extract(milliseconds FROM d)::int % 1000; END IF;
  RETURN date_part(tsql_unit(p), d)::int;
END $$;
CREATE OR REPLACE FUNCTION tsql_datename(p text, d timestamp) RETURNS text LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE tsql_unit(p) WHEN 'month' THEN to_char(d, 'FMMonth') WHEN 'dow' THEN to_char(d, 'FMDay') ELSE tsql_datepart(p, d)::text END $$;

-- CONVERT(varchar, x, style) / CAST(x AS varchar)
CREATE OR REPLACE FUNCTION tsql_tochar(v anyelement, style integer) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT v::text';
CREATE OR REPLACE FUNCTION tsql_tochar(v uuid, style integer) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT upper(v::text)';
CREATE OR REPLACE FUNCTION tsql_tochar(v text, style integer) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT v';
CREATE OR REPLACE FUNCTION tsql_tochar(v double precision, style integer) RETURNS text LANGUAGE sql IMMUTABLE AS
  $$SELECT CASE WHEN v = trunc(v) AND abs(v) < 1e15 THEN trunc(v)::bigint::text ELSE (round(v::numeric, 6 - greatest(0, floor(log(abs(v)))::int + 1))::double precision)::text END$$;
CREATE OR REPLACE FUNCTION tsql_tochar(v timestamp, style integer) RETURNS text LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE style
    WHEN 1 THEN to_char(v, 'MM/DD/YY')
    WHEN 101 THEN to_char(v, 'MM/DD/YYYY')
    WHEN 2 THEN to_char(v, 'YY.MM.DD')
    WHEN 102 THEN to_char(v, 'YYYY.MM.DD')
    WHEN 3 THEN to_char(v, 'DD/MM/YY')
    WHEN 103 THEN to_char(v, 'DD/MM/YYYY')
    WHEN 4 THEN to_char(v, 'DD.MM.YY')
    WHEN 104 THEN to_char(v, 'DD.MM.YYYY')
    WHEN 5 THEN to_char(v, 'DD-MM-YY')
    WHEN 105 THEN to_char(v, 'DD-MM-YYYY')
    WHEN 6 THEN to_char(v, 'DD Mon YY')
    WHEN 106 THEN to_char(v, 'DD Mon YYYY')
    WHEN 7 THEN to_char(v, 'Mon DD, YY')
    WHEN 107 THEN to_char(v, 'Mon DD, YYYY')
    WHEN 8 THEN to_char(v, 'HH24:MI:SS')
    WHEN 108 THEN to_char(v, 'HH24:MI:SS')
    WHEN 9 THEN to_char(v, 'Mon ') || lpad(extract(day FROM v)::text, 2) || to_char(v, ' YYYY ') || lpad(to_char(v, 'FMHH12'), 2) || to_char(v, ':MI:SS:MSAM')
    WHEN 109 THEN to_char(v, 'Mon ') || lpad(extract(day FROM v)::text, 2) || to_char(v, ' YYYY ') || lpad(to_char(v, 'FMHH12'), 2) || to_char(v, ':MI:SS:MSAM')
    WHEN 10 THEN to_char(v, 'MM-DD-YY')
    WHEN 110 THEN to_char(v, 'MM-DD-YYYY')
    WHEN 11 THEN to_char(v, 'YY/MM/DD')
    WHEN 111 THEN to_char(v, 'YYYY/MM/DD')
    WHEN 12 THEN to_char(v, 'YYMMDD')
    WHEN 112 THEN to_char(v, 'YYYYMMDD')
    WHEN 120 THEN to_char(v, 'YYYY-MM-DD HH24:MI:SS')
    WHEN 20 THEN to_char(v, 'YYYY-MM-DD HH24:MI:SS')
    WHEN 121 THEN to_char(v, 'YYYY-MM-DD HH24:MI:SS.MS')
    WHEN 21 THEN to_char(v, 'YYYY-MM-DD HH24:MI:SS.MS')
    WHEN 126 THEN to_char(v, 'YYYY-MM-DD"T"HH24:MI:SS.MS')
    ELSE to_char(v, 'Mon ') || lpad(extract(day FROM v)::text, 2) || to_char(v, ' YYYY ') || lpad(to_char(v, 'FMHH12'), 2) || to_char(v, ':MIAM')
  END $$;
CREATE OR REPLACE FUNCTION tsql_tochar(v date, style integer) RETURNS text LANGUAGE sql IMMUTABLE AS
  $$SELECT CASE WHEN style = 0 THEN to_char(v, 'YYYY-MM-DD') ELSE tsql_tochar(v::timestamp, style) END$$;
CREATE OR REPLACE FUNCTION tsql_tochar(v timestamptz, style integer) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT tsql_tochar(v::timestamp, style)';

-- CONVERT(datetime, x, style) / CAST(x AS datetime)
CREATE OR REPLACE FUNCTION tsql_todatetime(v text, style integer) RETURNS timestamp LANGUAGE plpgsql STABLE AS $$
DECLARE s text := btrim(v);
BEGIN
  IF s IS NULL THEN RETURN NULL; END IF;
  IF s = '' THEN RETURN timestamp '1900-01-01'; END IF;
  IF style IN (3, 103, 4, 104, 5, 105) THEN
    RETURN to_timestamp(s, CASE WHEN style IN (3, 4, 5) THEN 'DD/MM/YY HH24:MI:SS' ELSE 'DD/MM/YYYY HH24:MI:SS' END)::timestamp;
  END IF;
  RETURN s::timestamp;
END $$;
CREATE OR REPLACE FUNCTION tsql_todatetime(v timestamp, style integer) RETURNS timestamp LANGUAGE sql IMMUTABLE AS 'SELECT v';
CREATE OR REPLACE FUNCTION tsql_todatetime(v timestamptz, style integer) RETURNS timestamp LANGUAGE sql IMMUTABLE AS 'SELECT v::timestamp';
CREATE OR REPLACE FUNCTION tsql_todatetime(v date, style integer) RETURNS timestamp LANGUAGE sql IMMUTABLE AS 'SELECT v::timestamp';
CREATE OR REPLACE FUNCTION tsql_todatetime(v numeric, style integer) RETURNS timestamp LANGUAGE sql IMMUTABLE AS
  $$SELECT timestamp '1900-01-01' + v * interval '1 day'$$;
CREATE OR REPLACE FUNCTION tsql_todatetime(v double precision, style integer) RETURNS timestamp LANGUAGE sql IMMUTABLE AS
  $$SELECT timestamp '1900-01-01' + v * interval '1 day'$$;
CREATE OR REPLACE FUNCTION tsql_todatetime(v integer, style integer) RETURNS timestamp LANGUAGE sql IMMUTABLE AS
  $$SELECT timestamp '1900-01-01' + v * interval '1 day'$$;

-- CONVERT(int, x): SQL Server truncates numbers and reads digits from text
CREATE OR REPLACE FUNCTION tsql_toint(v text) RETURNS bigint LANGUAGE sql IMMUTABLE AS 'SELECT trunc(btrim(v)::numeric)::bigint';
CREATE OR REPLACE FUNCTION tsql_toint(v numeric) RETURNS bigint LANGUAGE sql IMMUTABLE AS 'SELECT trunc(v)::bigint';
CREATE OR REPLACE FUNCTION tsql_toint(v double precision) RETURNS bigint LANGUAGE sql IMMUTABLE AS 'SELECT trunc(v)::bigint';
CREATE OR REPLACE FUNCTION tsql_toint(v bigint) RETURNS bigint LANGUAGE sql IMMUTABLE AS 'SELECT v';
CREATE OR REPLACE FUNCTION tsql_toint(v integer) RETURNS bigint LANGUAGE sql IMMUTABLE AS 'SELECT v::bigint';
CREATE OR REPLACE FUNCTION tsql_toint(v smallint) RETURNS bigint LANGUAGE sql IMMUTABLE AS 'SELECT v::bigint';
CREATE OR REPLACE FUNCTION tsql_toint(v boolean) RETURNS bigint LANGUAGE sql IMMUTABLE AS 'SELECT v::int::bigint';

-- FORMAT(datetime, '.NET format')
CREATE OR REPLACE FUNCTION format(v timestamp, f text) RETURNS text LANGUAGE sql IMMUTABLE AS $$
  SELECT to_char(v, replace(replace(replace(replace(replace(replace(replace(replace(replace(f,
    'yyyy', 'YYYY'), 'dd', 'DD'), 'HH', 'HH24'), 'hh', 'HH12'), 'mm', 'MI'), 'ss', 'SS'), 'tt', 'AM'), 'MMM', 'Mon'), 'h:', 'FMHH12:')) $$;

-- datetime compared with OLE-automation style numbers (days since 1900-01-01)
DO $$
DECLARE op text; fn text;
BEGIN
  FOREACH op IN ARRAY ARRAY['=', '<>', '<', '<=', '>', '>='] LOOP
    fn := 'tsql_cmp_' || md5(op);
    EXECUTE format('CREATE OR REPLACE FUNCTION %I(a timestamp, b numeric) RETURNS boolean LANGUAGE sql IMMUTABLE AS %L', fn,
      'SELECT a ' || op || ' (timestamp ''1900-01-01'' + b * interval ''1 day'')');
    IF NOT EXISTS (SELECT 1 FROM pg_operator WHERE oprname = op AND oprleft = 'timestamp'::regtype AND oprright = 'numeric'::regtype) THEN
      EXECUTE format('CREATE OPERATOR %s (LEFTARG = timestamp, RIGHTARG = numeric, FUNCTION = %I)', op, fn);
    END IF;
  END LOOP;
END $$;

-- catalog reads the code does
CREATE OR REPLACE VIEW sysindexes AS SELECT indexname::citext AS name, tablename::citext AS tblname FROM pg_indexes WHERE schemaname = 'public';
CREATE OR REPLACE VIEW sys.indexes AS SELECT indexname::citext AS name, (quote_ident(tablename))::regclass::oid::int AS object_id FROM pg_indexes WHERE schemaname = 'public';
CREATE OR REPLACE VIEW sys.objects AS
  SELECT c.relname::citext AS name, c.oid::int AS object_id,
         (CASE c.relkind WHEN 'r' THEN 'U' WHEN 'v' THEN 'V' ELSE 'U' END)::citext AS type,
         (CASE c.relkind WHEN 'r' THEN 'USER_TABLE' WHEN 'v' THEN 'VIEW' ELSE 'USER_TABLE' END)::citext AS type_desc
  FROM pg_class c JOIN pg_namespace n ON n.oid = c.relnamespace WHERE n.nspname = 'public' AND c.relkind IN ('r', 'v')
  UNION ALL SELECT name::citext, 0, 'P'::citext, 'SQL_STORED_PROCEDURE'::citext FROM sys.tds_procs;
CREATE OR REPLACE VIEW sys.sql_modules AS SELECT 0 AS object_id, ('CREATE PROCEDURE ' || name || ' ' || params || ' AS ' || body)::citext AS definition FROM sys.tds_procs;
CREATE OR REPLACE VIEW sys.tables AS SELECT c.relname::citext AS name, c.oid::int AS object_id FROM pg_class c JOIN pg_namespace n ON n.oid = c.relnamespace WHERE n.nspname = 'public' AND c.relkind = 'r';
CREATE OR REPLACE VIEW sys.columns AS SELECT a.attname::citext AS name, a.attrelid::int AS object_id, a.attnum::int AS column_id
  FROM pg_attribute a JOIN pg_class c ON c.oid = a.attrelid JOIN pg_namespace n ON n.oid = c.relnamespace WHERE n.nspname = 'public' AND a.attnum > 0 AND NOT a.attisdropped;

-- uniqueidentifier read as text where SQL Server converts it implicitly (LIKE, string +)
CREATE OR REPLACE FUNCTION tsql_uuid_like(a uuid, b text) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT upper(a::text) ILIKE b';
CREATE OR REPLACE FUNCTION tsql_uuid_notlike(a uuid, b text) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT NOT (upper(a::text) ILIKE b)';
CREATE OR REPLACE FUNCTION tsql_concat_tu(a text, b uuid) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT a || upper(b::text)';
CREATE OR REPLACE FUNCTION tsql_concat_ut(a uuid, b text) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT upper(a::text) || b';
-- uniqueidentifier compared with text (e.g. CONVERT(CHAR(40), id)): SQL Server converts the text
CREATE OR REPLACE FUNCTION tsql_uuid_eq_t(a uuid, b citext) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT upper(a::text) = upper(trim(b::text))';
CREATE OR REPLACE FUNCTION tsql_t_eq_uuid(a citext, b uuid) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT upper(trim(a::text)) = upper(b::text)';
CREATE OR REPLACE FUNCTION tsql_uuid_ne_t(a uuid, b citext) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT upper(a::text) <> upper(trim(b::text))';
CREATE OR REPLACE FUNCTION tsql_t_ne_uuid(a citext, b uuid) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT upper(trim(a::text)) <> upper(b::text)';
DO $$ BEGIN
  IF NOT EXISTS (SELECT 1 FROM pg_operator WHERE oprname = '~~' AND oprleft = 'uuid'::regtype) THEN
    CREATE OPERATOR ~~ (LEFTARG = uuid, RIGHTARG = text, FUNCTION = tsql_uuid_like);
    CREATE OPERATOR !~~ (LEFTARG = uuid, RIGHTARG = text, FUNCTION = tsql_uuid_notlike);
  END IF;
  IF NOT EXISTS (SELECT 1 FROM pg_operator WHERE oprname = '=' AND oprleft = 'uuid'::regtype AND oprright = 'citext'::regtype) THEN
    CREATE OPERATOR = (LEFTARG = uuid, RIGHTARG = citext, FUNCTION = tsql_uuid_eq_t);
    CREATE OPERATOR = (LEFTARG = citext, RIGHTARG = uuid, FUNCTION = tsql_t_eq_uuid);
    CREATE OPERATOR <> (LEFTARG = uuid, RIGHTARG = citext, FUNCTION = tsql_uuid_ne_t);
    CREATE OPERATOR <> (LEFTARG = citext, RIGHTARG = uuid, FUNCTION = tsql_t_ne_uuid);
  END IF;
  IF NOT EXISTS (SELECT 1 FROM pg_operator WHERE oprname = '+' AND oprleft = 'text'::regtype AND oprright = 'uuid'::regtype) THEN
    CREATE OPERATOR + (LEFTARG = text, RIGHTARG = uuid, FUNCTION = tsql_concat_tu);
    CREATE OPERATOR + (LEFTARG = uuid, RIGHTARG = text, FUNCTION = tsql_concat_ut);
  END IF;
END $$;

-- ISNULL(x, ''): the empty string converted to x's type, as SQL Server converts it
CREATE OR REPLACE FUNCTION tsql_blank(x anyelement) RETURNS anyelement LANGUAGE plpgsql STABLE AS $$
DECLARE r x%TYPE; t regtype := pg_typeof(x);
BEGIN
  IF t IN ('timestamp'::regtype, 'timestamp(3)'::regtype, 'date'::regtype, 'timestamptz'::regtype) THEN
    EXECUTE format('SELECT %L::%s', '1900-01-01', t) INTO r;
  ELSIF t IN ('integer'::regtype, 'bigint'::regtype, 'smallint'::regtype, 'numeric'::regtype, 'double precision'::regtype, 'real'::regtype) THEN
    EXECUTE format('SELECT 0::%s', t) INTO r;
  ELSE
    EXECUTE format('SELECT %L::%s', '', t) INTO r;
  END IF;
  RETURN r;
END $$;

-- CASE and UNION over mixed types (the stand-in's second try when PostgreSQL refuses them): as T-SQL's
-- data-type precedence does, the character side converts to the other type. tsql_t(a, b) is a NULL of
-- the winning type of its arguments, tsql_c(x, p) is x converted to the winning type of x and p.
CREATE OR REPLACE FUNCTION tsql_t(a anycompatible, b anycompatible) RETURNS anycompatible LANGUAGE sql IMMUTABLE AS 'SELECT a';
CREATE OR REPLACE FUNCTION tsql_c(x anycompatible, p anycompatible) RETURNS anycompatible LANGUAGE sql IMMUTABLE AS 'SELECT x';
-- ISNULL(a, b) takes a's type: tsql_as(b, a) is b converted to a's type
CREATE OR REPLACE FUNCTION tsql_as(x anycompatible, p anycompatible) RETURNS anycompatible LANGUAGE sql IMMUTABLE AS 'SELECT x';
DO $$
DECLARE s text; t text; conv text;
BEGIN
  FOREACH s IN ARRAY ARRAY['text', 'citext'] LOOP
    FOREACH t IN ARRAY ARRAY['uuid', 'integer', 'bigint', 'smallint', 'numeric', 'double precision', 'real', 'timestamp', 'date'] LOOP
      conv := CASE t WHEN 'uuid' THEN 'btrim(x)::uuid' WHEN 'numeric' THEN 'btrim(x)::numeric'
        WHEN 'timestamp' THEN 'tsql_todatetime(x::text, 0)' WHEN 'date' THEN 'tsql_todatetime(x::text, 0)::date'
        ELSE format('CASE WHEN btrim(x) = %L THEN 0 ELSE btrim(x)::%s END', '', t) END;
      EXECUTE format('CREATE OR REPLACE FUNCTION tsql_t(a %s, b %s) RETURNS %s LANGUAGE sql IMMUTABLE AS %L', s, t, t, 'SELECT NULL::' || t);
      EXECUTE format('CREATE OR REPLACE FUNCTION tsql_t(a %s, b %s) RETURNS %s LANGUAGE sql IMMUTABLE AS %L', t, s, t, 'SELECT NULL::' || t);
      EXECUTE format('CREATE OR REPLACE FUNCTION tsql_c(x %s, p %s) RETURNS %s LANGUAGE sql STABLE AS %L', s, t, t, 'SELECT ' || conv);
      EXECUTE format('CREATE OR REPLACE FUNCTION tsql_c(x %s, p %s) RETURNS %s LANGUAGE sql IMMUTABLE AS %L', t, s, t, 'SELECT x');
      EXECUTE format('CREATE OR REPLACE FUNCTION tsql_as(x %s, p %s) RETURNS %s LANGUAGE sql STABLE AS %L', s, t, t, 'SELECT ' || conv);
      EXECUTE format('CREATE OR REPLACE FUNCTION tsql_as(x %s, p %s) RETURNS %s LANGUAGE sql IMMUTABLE AS %L', t, s, s, 'SELECT tsql_tochar(x, 0)::' || s);
    END LOOP;
  END LOOP;
END $$;

-- REPLACE: every match of the pattern, letter case aside, replaced by the plain text of the third argument
CREATE OR REPLACE FUNCTION tsql_replace(s text, f text, r text) RETURNS text LANGUAGE plpgsql IMMUTABLE AS $$
DECLARE o text := ''; p integer;
BEGIN
  IF s IS NULL OR f IS NULL OR r IS NULL THEN RETURN NULL; END IF;
  IF f = '' THEN RETURN s; END IF;
  LOOP
    p := strpos(lower(s), lower(f));
    EXIT WHEN p = 0;
    o := o || left(s, p - 1) || r;
    s := substr(s, p + length(f));
  END LOOP;
  RETURN o || s;
END $$;
CREATE OR REPLACE FUNCTION tsql_replace(s citext, f citext, r citext) RETURNS citext LANGUAGE sql IMMUTABLE AS 'SELECT tsql_replace(s::text, f::text, r::text)::citext';
