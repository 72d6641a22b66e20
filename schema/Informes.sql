-- Informes.mdb (local Access database of both programs) as SQLite tables
CREATE TABLE listadostemporal (list1 TEXT, list2 TEXT);
