-- Stand-in for the permit program's database, which belongs to that program and not to NewCodes:
-- only the tables and columns that the update scripts touch, with a few rows.
-- sqlite3 Database/lanveza.db3 < stubs/database.sql
CREATE TABLE HSCode (HSCode TEXT PRIMARY KEY, ExciseDuty REAL);
INSERT INTO HSCode VALUES ('22030011', 48), ('22041000', 70), ('24022090', 388), ('27101224', 0.64), ('27101971', 0);
CREATE TABLE CPC (CPCType TEXT, Code TEXT, DeclarationType TEXT, PRIMARY KEY (CPCType, Code, DeclarationType));
INSERT INTO CPC VALUES ('SCHEME', '5000', 'IPT'), ('SCHEME', '5000', 'INP');
