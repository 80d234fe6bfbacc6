-- What the project's T-SQL needs from SQL Server, made in the PostgreSQL database of the stand-in
CREATE DOMAIN datetime AS timestamp(3);
CREATE FUNCTION isnull(text, text) RETURNS text AS 'SELECT COALESCE($1, $2)' LANGUAGE sql IMMUTABLE;
CREATE FUNCTION isnull(numeric, numeric) RETURNS numeric AS 'SELECT COALESCE($1, $2)' LANGUAGE sql IMMUTABLE;
CREATE FUNCTION isnull(timestamp, timestamp) RETURNS timestamp AS 'SELECT COALESCE($1, $2)' LANGUAGE sql IMMUTABLE;
CREATE FUNCTION rtrim(numeric) RETURNS text AS 'SELECT rtrim($1::text)' LANGUAGE sql IMMUTABLE;
CREATE FUNCTION datetime103(text) RETURNS timestamp AS $$SELECT to_timestamp($1, 'DD/MM/YYYY')::timestamp$$ LANGUAGE sql IMMUTABLE;
CREATE FUNCTION datetime103(timestamp) RETURNS timestamp AS 'SELECT $1' LANGUAGE sql IMMUTABLE;
CREATE FUNCTION getdate() RETURNS timestamp AS 'SELECT localtimestamp(3)' LANGUAGE sql;
CREATE OPERATOR + (LEFTARG = text, RIGHTARG = text, FUNCTION = textcat);
