-- Models.db: the tables and columns of the simulator's model database that the library uses.
CREATE TABLE DB_KAT (sName TEXT, sPath TEXT, sbPfad TEXT, sSection TEXT);
CREATE TABLE Models (sPath TEXT, sSection TEXT);
