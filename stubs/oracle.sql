-- Stand-in for Oracle: the pieces of Oracle that the page's SQL uses and PostgreSQL lacks.
CREATE TABLE dual (dummy varchar(1));
INSERT INTO dual VALUES ('X');
CREATE FUNCTION nvl(anyelement, anyelement) RETURNS anyelement
    LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, $2)';
