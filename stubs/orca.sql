-- Stand-in for the clinic's ORCA database, a server this machine does not have: what
-- Create_Connection_Npgsql2 connects to (database orca on port 5432, the user and password typed
-- into ORCA接続情報) and the one table the program changes, with only the columns it reads and
-- writes beside a key. Loaded by orcadb.sh; loading it again starts from empty.
SET client_min_messages = warning;
DROP DATABASE IF EXISTS orca;
DROP ROLE IF EXISTS orca;
CREATE ROLE orca LOGIN PASSWORD 'standin';
CREATE DATABASE orca OWNER orca ENCODING 'UTF8' TEMPLATE template0;
\connect orca
SET ROLE orca;
CREATE TABLE tbl_ptbyomei (
    id        serial PRIMARY KEY,
    creymd    character(8),
    upymd     character(8),
    nyugaikbn character(1)
);
