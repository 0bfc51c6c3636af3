-- Stand-in for SQL Server: the T-SQL that src/ uses and PostgreSQL lacks, made to work in PostgreSQL.
CREATE EXTENSION IF NOT EXISTS citext;

CREATE FUNCTION isnull(anyelement, anyelement) RETURNS anyelement
    LANGUAGE sql IMMUTABLE AS 'SELECT COALESCE($1, $2)';

-- ISNULL(int_column, '') gives 0, as SQL Server turns '' into 0.
CREATE FUNCTION isnull(integer, text) RETURNS integer
    LANGUAGE sql IMMUTABLE AS 'SELECT COALESCE($1, CAST(NULLIF($2, '''') AS integer), 0)';

-- LEN leaves trailing blanks out.
CREATE FUNCTION len(text) RETURNS integer
    LANGUAGE sql IMMUTABLE AS 'SELECT length(rtrim($1))';

-- A negative count gives NULL.
CREATE FUNCTION replicate(integer, integer) RETURNS text
    LANGUAGE sql IMMUTABLE AS 'SELECT CASE WHEN $2 >= 0 THEN repeat($1::text, $2) END';

-- LTRIM and RTRIM of citext keep it citext.
CREATE FUNCTION ltrim(citext) RETURNS citext LANGUAGE sql IMMUTABLE AS 'SELECT ltrim($1::text)::citext';
CREATE FUNCTION rtrim(citext) RETURNS citext LANGUAGE sql IMMUTABLE AS 'SELECT rtrim($1::text)::citext';

-- + between strings joins them, into citext, which compares without regard to case.
CREATE FUNCTION citextcat(text, text) RETURNS citext LANGUAGE sql IMMUTABLE AS 'SELECT ($1 || $2)::citext';
CREATE OPERATOR + (leftarg = text, rightarg = text, function = citextcat);
