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

CREATE FUNCTION replicate(integer, integer) RETURNS text
    LANGUAGE sql IMMUTABLE AS 'SELECT repeat($1::text, $2)';

-- + between strings joins them.
CREATE OPERATOR + (leftarg = text, rightarg = text, function = textcat);
