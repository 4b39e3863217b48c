-- pg_compat.sql: makes a PostgreSQL 15 database answer the Oracle SQL of SK0722
-- (stand-in for the Oracle server). Run as a superuser, may be run again:
--   psql -v ON_ERROR_STOP=1 -d <db> -f pg_compat.sql
-- orafce gives NVL, DECODE and the USER_TABLES view (in schema oracle).

CREATE EXTENSION IF NOT EXISTS orafce;

-- DECODE(numeric_column, 0, numeric_column, numeric_column):
-- orafce wants the first two arguments of one type, numeric vs integer does not match.
-- Like Oracle, a NULL first argument matches a NULL second one.
-- Side effect: DECODE(integer_expr, 1, 'a', 'b') now picks this overload and fails on 'a';
-- the program has no such call (write CASE there if one is ever needed).
CREATE OR REPLACE FUNCTION public.decode(expr numeric, search integer, result numeric, other numeric)
RETURNS numeric
LANGUAGE sql IMMUTABLE
AS $$
    SELECT CASE WHEN expr IS NOT DISTINCT FROM search THEN result ELSE other END
$$;

-- orafce leaves its USER_TABLES view readable by superusers only.
GRANT SELECT ON oracle.user_tables TO PUBLIC;

-- Every new session finds the orafce functions without a schema name.
ALTER DATABASE :"DBNAME" SET search_path = public, oracle;
