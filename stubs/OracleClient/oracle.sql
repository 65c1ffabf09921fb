-- Part of the OracleClient replacement: the Oracle built-ins that the program's SQL uses, for PostgreSQL.
CREATE VIEW DUAL AS SELECT CAST('X' AS VARCHAR(1)) AS DUMMY;
CREATE FUNCTION NVL(anycompatible, anycompatible) RETURNS anycompatible
    AS 'SELECT COALESCE($1, $2)' LANGUAGE SQL IMMUTABLE;
